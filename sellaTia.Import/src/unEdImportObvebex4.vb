' Imports features and lookup rows from an Access database into the tables held by
' unEdImportMain.unEdService. Both entry points open the file with GetOleDBConnection and stop
' unless unEd_Settings has a version column that parses to at least the minimum constant.
' OpenObvebex4File then loads seven fixed feature tables in a set order, followed by four lookup
' tables. OpenObvebex4File_General instead routes each editor table that also exists in the file
' to LoadDataTable or LoadFeatureTable, chosen by feature type. Feature loaders skip rows whose
' UNEDID is already present, decode geometry and style blobs through the service, and copy
' attributes except array_of_system_columns.
Imports sellaTia.TypeLib
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Module unEdImportObvebex4

#Region "Obvebex4 database"
    ''' <summary>
    ''' One entry of the generic import plan, built by GetListOfTablesToImport from the editor's own
    ''' table definitions and read back by OpenObvebex4File_General in list order.
    ''' </summary>
    Private Structure StructTableToImport
        ''' <summary>
        ''' Table name as the editor knows it. OpenObvebex4File_General imports the entry only when
        ''' this exact string is among the file's user tables.
        ''' </summary>
        Dim Name As String
        ''' <summary>
        ''' Decides the route in OpenObvebex4File_General: ftNonSpatial goes to LoadDataTable, and
        ''' any other value goes to LoadFeatureTable, where it also picks the geometry kind and the
        ''' default style.
        ''' </summary>
        Dim FeatureType As sellaTia.TypeLib.enumFeatureType
        ''' <summary>
        ''' Shown as the status text while this table is imported.
        ''' </summary>
        Dim Description As String
    End Structure

    ''' <summary>
    ''' Column names the attribute-copy loops leave out. Their values are either set explicitly
    ''' (SUB_TYPE, the FROM and TO connection fields, STYLE and DATUM) or decoded separately
    ''' (SHAPE), or they are not copied at all (OBJECTID, UNEDID, ENABLED, SELECTED). The lookup
    ''' uses the array's Contains, which compares strings case-sensitively, so a column spelled
    ''' "Shape" would not be excluded.
    ''' </summary>
    Private array_of_system_columns() As String = {"OBJECTID", "UNEDID", "SUB_TYPE", "ENABLED", "SELECTED",
                                                   "FROM_FEATURE", "FROM_FEATURE_ID", "FROM_FEATURE_ADDRESS", "TO_FEATURE", "TO_FEATURE_ID", "TO_FEATURE_ADDRESS", "SHAPE", "STYLE", "DATUM"}

    ''' <summary>
    ''' Generic import. Every editor table whose name also exists in the database is imported, in
    ''' the order the editor lists its tables. The version checks are the same as in OpenObvebex4File.
    ''' There is no exception handler here, so errors raised by LoadFeatureTable reach the caller.
    ''' </summary>
    Public Sub OpenObvebex4File_General(ByVal sFileName As String)
        ' A Nothing connection means the extension was not recognised or neither OLE DB provider
        ' could open the file. In that case the method ends without any message.
        Dim dbCon As OleDbConnection = GetOleDBConnection(sFileName)
        If dbCon IsNot Nothing Then
            'we need to identify version of database
            Dim dbase_properties As DataTable = GetDataTable(dbCon, "SELECT * FROM unEd_Settings")
            ' GetDataTable returning Nothing is taken to mean the settings table cannot be read,
            ' so the file is rejected as not being this kind of database.
            If dbase_properties Is Nothing Then
                MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_obvebex4_database"),
                                unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' A settings table without a version column is reported separately from a version that
            ' is too low, because the two messages differ.
            If Not dbase_properties.Columns.Contains("version") Then
                MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_possibly_old_obvebex4_database"),
                                unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim version_database As Integer = 0
            ' Only the first settings row is read, so unEd_Settings must hold at least one row. If
            ' the text does not parse as an integer, the value is reset to 0 so that the check
            ' below rejects the file.
            If Integer.TryParse(CStr(dbase_properties.Rows(0).Item("version")), version_database) = False Then version_database = 0
            ' Any value below this minimum, including the 0 produced by a parse failure, stops the
            ' import before any table is touched.
            If version_database < 20190606 Then
                MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_old_obvebex4_database"),
                                unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'get table list to import
            Dim lst As List(Of StructTableToImport) = GetListOfTablesToImport()
            'get list of user tables in selected database
            Dim lst_userTables As List(Of String) = GetListOfUserTables(dbCon)

            ' When either list is Nothing or empty, nothing is imported, but the connection is
            ' still closed below.
            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                If lst_userTables IsNot Nothing AndAlso lst_userTables.Count > 0 Then
                    ' max is the last index of the editor's table list, so the loop visits every
                    ' editor table once, whether or not the file contains it.
                    Dim max As Integer = lst.Count - 1
                    Dim prgs_rs As Integer = 0
                    For i As Integer = 0 To max Step 1
                        ' Math.Round(100 * i / (max + 1)) turns the position into a whole
                        ' percentage, and the service is called only when that figure changes.
                        ' With 4 tables the values are 0, 25, 50 and 75, and the loop itself never
                        ' reports 100.
                        If Math.Round(100 * i / (max + 1)) <> prgs_rs Then
                            prgs_rs = Math.Round(100 * i / (max + 1))
                            unEdService.ProgressValue(prgs_rs)
                        End If
                        ' The status text is set for every editor table, including those the file
                        ' lacks, so it can briefly show a table that is then skipped.
                        unEdService.StatusValue(lst(i).Description)
                        ' Compares names with List(Of String).Contains, which is case-sensitive.
                        ' An editor table therefore matches only a file table spelled exactly the
                        ' same.
                        If lst_userTables.Contains(lst(i).Name) Then
                            ' Non-spatial tables are merged as plain rows. All other feature types
                            ' go through the generic feature loader.
                            If lst(i).FeatureType = sellaTia.TypeLib.enumFeatureType.ftNonSpatial Then
                                LoadDataTable(dbCon, lst(i).Name)
                            Else
                                LoadFeatureTable(dbCon, lst(i).Name, lst(i).FeatureType)
                            End If
                        End If
                    Next
                End If
            End If

            ' The connection is released once all listed tables have been processed.
            dbCon.Close()
            dbCon.Dispose()
            dbCon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fixed-schema import that loads seven named feature tables and then four lookup tables. Any
    ''' exception is caught and logged here, and the Finally block closes the connection on every
    ''' exit path.
    ''' </summary>
    Public Sub OpenObvebex4File(ByVal pszFilename As String)
        Dim dbCon As OleDbConnection = Nothing
        ' The Try/Finally covers the early Exit Sub statements below as well, because Exit Sub
        ' inside a Try still runs Finally, so the connection is closed on each rejection path.
        Try
            'pripoj ADO.NET
            dbCon = GetOleDBConnection(pszFilename)
            If dbCon IsNot Nothing Then
                'we need to identify version of database
                Dim dbase_properties As DataTable = GetDataTable(dbCon, "SELECT * FROM unEd_Settings")
                If dbase_properties Is Nothing Then
                    ' Same rejection as in OpenObvebex4File_General: an unreadable unEd_Settings
                    ' means the file is not treated as this kind of database.
                    MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_obvebex4_database"),
                                    unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If Not dbase_properties.Columns.Contains("version") Then
                    MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_possibly_old_obvebex4_database"),
                                    unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim version_database As Integer = 0
                ' As in the general import, the first row must exist, and unparsable text becomes
                ' 0 and is rejected by the version check.
                If Integer.TryParse(CStr(dbase_properties.Rows(0).Item("version")), version_database) = False Then version_database = 0
                If version_database < 20190606 Then
                    MessageBox.Show(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_old_obvebex4_database"),
                                    unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                'pro kazdou presnou (tabulka) se vytvori dotaz
                Dim sTableUzel As IFeatureTable = unEdImportMain.unEdService.Table("k_uzel")
                Dim sTableUsek As IFeatureTable = unEdImportMain.unEdService.Table("k_usek")
                Dim sTableCS As IFeatureTable = unEdImportMain.unEdService.Table("k_cerpadlo")
                Dim sTableOK As IFeatureTable = unEdImportMain.unEdService.Table("k_preliv")
                Dim sTableOtvor As IFeatureTable = unEdImportMain.unEdService.Table("k_otvor")
                Dim sTablePovodi As IFeatureTable = unEdImportMain.unEdService.Table("povodi")
                Dim sTableUzlovyVtok As IFeatureTable = unEdImportMain.unEdService.Table("uzlovy_vtok")

                'sem ulozime UNEDID, pokud uz v tabulce existuje
                Dim list_of_unedid As New List(Of String)
                ' Stays Nothing until AddListOfStringToStringBuilder creates it for the first
                ' non-empty section. Its being non-Nothing later decides whether a report file is
                ' written and shown.
                Dim sb_report As System.Text.StringBuilder = Nothing 'to file if we will be importing elements for obsolete infPolygon

                ' The same localised text is used both as the status line and as the report
                ' section title for this table.
                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))
                list_of_unedid.Clear()
                ' Feature tables load in a fixed order: manholes, pipes, pumps, weirs, orifices,
                ' catchments, then node inflows. Each loader catches and logs its own errors, so a
                ' failure in one table does not stop the later ones.
                LoadNodeTable(dbCon, sTableUzel, list_of_unedid)
                ' A report section is added only when the loader left entries in the shared list,
                ' which keeps empty titles out of the report.
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))
                list_of_unedid.Clear()
                ' Pipes are loaded next with the same shared list, after it has been cleared.
                LoadLinkTable(dbCon, sTableUsek, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pump_table"))
                list_of_unedid.Clear()
                LoadPumpTable(dbCon, sTableCS, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pump_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_weir_table"))
                list_of_unedid.Clear()
                LoadWeirTable(dbCon, sTableOK, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_weir_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_orifice_table"))
                list_of_unedid.Clear()
                LoadOrificeTable(dbCon, sTableOtvor, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_orifice_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"))
                list_of_unedid.Clear()
                LoadCatchmentTable(dbCon, sTablePovodi, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"), list_of_unedid, sb_report)
                End If

                unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_node_inflow_table"))
                list_of_unedid.Clear()
                LoadPointInflowTable(dbCon, sTableUzlovyVtok, list_of_unedid)
                If list_of_unedid.Count > 0 Then
                    AddListOfStringToStringBuilder(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_node_inflow_table"), list_of_unedid, sb_report)
                End If

                ' Writes the table references back into the service under the same names they were
                ' read from. This keeps the service holding whatever object the ByRef loaders left
                ' in each variable.
                unEdImportMain.unEdService.Table("k_uzel") = sTableUzel
                unEdImportMain.unEdService.Table("k_usek") = sTableUsek
                unEdImportMain.unEdService.Table("k_cerpadlo") = sTableCS
                unEdImportMain.unEdService.Table("k_preliv") = sTableOK
                unEdImportMain.unEdService.Table("k_otvor") = sTableOtvor
                unEdImportMain.unEdService.Table("povodi") = sTablePovodi
                unEdImportMain.unEdService.Table("uzlovy_vtok") = sTableUzlovyVtok

                ' Lookup tables are merged after the feature tables. LoadDataTable adds only rows
                ' whose key value is not already present, and it logs its own errors per table.
                LoadDataTable(dbCon, "c_profil_nazev")
                LoadDataTable(dbCon, "c_material")
                LoadDataTable(dbCon, "c_stoka")
                LoadDataTable(dbCon, "c_data")

                ' The report exists only if at least one loader section was added. Otherwise the
                ' import finishes without a file or a message.
                If sb_report IsNot Nothing Then
                    ' The report always goes to the same file name in the user's Documents folder,
                    ' so each import replaces the previous report.
                    Dim strSubdir As String = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "import_obvebex4.txt")
                    ' UnicodeEncoding writes UTF-16 little-endian text with a byte order mark.
                    Dim unix As New System.Text.UnicodeEncoding
                    ' The append argument is False, so an existing file at this path is
                    ' overwritten rather than extended.
                    Dim srWriter As New System.IO.StreamWriter(strSubdir, False, unix)
                    srWriter.Write(sb_report.ToString)
                    srWriter.Flush()
                    srWriter.Dispose()

                    ' The localised message is a format string: {0} receives a line break and {1}
                    ' the report path.
                    MessageBox.Show(String.Format(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_elemnts_not_imported"), vbNewLine, strSubdir),
                                    unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Process.Start on a file path opens it with the application Windows
                    ' associates with .txt files.
                    Process.Start(strSubdir)
                End If
            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller cannot tell a failed import
            ' from a successful one.
            GlobalWriteError("unEdImportObvebex4:OpenObvebex4File", ex, "")
        Finally
            ' Runs after success, after an exception, and after the early Exit Sub rejections
            ' alike, so the connection is closed exactly once here.
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
                dbCon = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens an Access file over OLE DB and returns the connection only in the Open state. The
    ''' provider is chosen from the file extension, and if that provider fails the other one is
    ''' tried once.
    ''' </summary>
    Public Function GetOleDBConnection(ByVal strFileName As String) As OleDbConnection
        ' The extension is whatever follows the last dot. For "C:\net.MDB" position is 6 and the
        ' extension becomes "mdb" after ToLower. A name without a dot (-1), or one whose only dot
        ' is its first character (0), falls through to Return Nothing.
        Dim position As Integer = strFileName.LastIndexOf(".")
        If position > 0 Then
            Dim extension As String = strFileName.Substring(position + 1)
            extension = extension.ToLower
            Dim dbCon As New OleDbConnection
            ' "mdb" and "hdb" start with the Jet 4.0 provider, and "accdb" starts with ACE 12.0.
            If extension.Equals("mdb") OrElse extension.Equals("hdb") Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';", strFileName)
            ElseIf extension.Equals("accdb") Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';", strFileName)
            End If

            ' For any other extension no connection string was set, so its Length is 0 and the
            ' method returns Nothing without trying to open.
            If dbCon.ConnectionString.Length > 0 Then
                Try
                    ' A failed first attempt is only logged. The state check below then decides
                    ' whether to retry.
                    dbCon.Open()
                Catch ex As Exception
                    GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, "")
                End Try

                ' The retry swaps providers: Jet becomes ACE and ACE becomes Jet. An .mdb file can
                ' therefore still open on a machine that has only the ACE provider, and the
                ' reverse also holds.
                If dbCon.State <> ConnectionState.Open Then
                    Try
                        If dbCon.ConnectionString.Contains("Microsoft.Jet.OLEDB.4.0") Then
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';", strFileName)
                        ElseIf dbCon.ConnectionString.Contains("Microsoft.ACE.OLEDB.12.0") Then
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';", strFileName)
                        End If
                        dbCon.Open()
                    Catch ex As Exception
                        GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, "")
                    End Try
                End If

                ' Only an open connection is returned. Callers check for Nothing instead of
                ' catching an exception.
                If dbCon.State = ConnectionState.Open Then
                    Return dbCon
                End If
            End If
        End If

        ' Reached for an unknown or missing extension, or when both providers failed to open the
        ' file.
        Return Nothing

    End Function

    ''' <summary>
    ''' Adds enabled rows of k_uzel to the node table as point features. Rows whose UNEDID already
    ''' exists are skipped. New features get the decoded geometry, a style, a subtype, an optional
    ''' TO connection, the import time in DATUM, and copies of matching attribute columns.
    ''' </summary>
    Private Sub LoadNodeTable(ByVal dbCon As OleDbConnection, ByRef sTableUzel As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            ' The ENABLED filter is applied in SQL, so disabled rows are never read. If
            ' GetDataTable returns Nothing, the Rows access throws, and the Catch below logs it.
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM k_uzel WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' Numbering starts at the number of features already in the table. If the table
                ' holds 10, the first new node receives 10 and "11", and the next one 11 and "12".
                Dim pocetObjektu As Integer = sTableUzel.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                ' The editor table's column names are read once and drive the attribute copy.
                ' Source columns missing from this list are ignored.
                Dim systableColumnList() As String = sTableUzel.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                ' Resets the progress display to 0 before the rows are processed.
                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    ' Reports a whole percentage only when it changes. With 200 rows, i = 1 gives
                    ' 0.5, which Math.Round rounds to 0 (to even), so nothing is reported. i = 3
                    ' gives 1.5, which rounds to 2 and is reported.
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    ' ToString turns a DBNull UNEDID into an empty string. That value is then used
                    ' both for the duplicate lookup and as the new feature's id.
                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' The filter looks for a feature with the same UNEDID. Any match means the row
                    ' is skipped, and the existing feature is left unchanged rather than updated.
                    curUnedObjekty = sTableUzel.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            ' Only a SHAPE stored as a byte array produces a feature. A row with a
                            ' DBNull shape is skipped and does not advance the numbering.
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' The shape blob is decoded as point geometry. objectId is reset to 0
                            ' before each decode call.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.POINT)

                            'version with new style
                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            ' STYLE is optional per row. DBNull leaves the style unset, and the
                            ' factory default is used below.
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                ' A style blob of 0 or 1 bytes is treated like a missing style and
                                ' not decoded.
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            ' Falls back to a fresh point style when no usable style blob was
                            ' found.
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)

                            ' The feature is built from the decoded geometry, with the running
                            ' count and its one-based string as the numbering arguments.
                            Dim featureNODE As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featureNODE.Style = NewIGeoObjektStyle
                            featureNODE.sellaTiaID = curUNEDID
                            ' The feature is added to the table before its attributes are filled.
                            ' The DataRow obtained next is then filled with the row's values.
                            sTableUzel.FeatureAdd(featureNODE)

                            If featureNODE IsNot Nothing Then
                                ' The feature's attribute row. DATUM and the copied attributes are
                                ' written into it directly.
                                Dim rowAttributessystableDatabaze As DataRow = featureNODE.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A node without SUB_TYPE gets 100, while the other loaders in
                                    ' this module use -1 for the same case.
                                    featureNODE.SubType = 100
                                Else
                                    ' The raw database value is assigned and converted implicitly
                                    ' to the SubType type. A value that does not convert throws
                                    ' and ends the whole table load through the Catch.
                                    featureNODE.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' TO_FEATURE holds the target table name and must exist as a
                                    ' column. Its two detail columns are optional and are checked
                                    ' with Columns.Contains before they are read.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        ' A present but null TO_FEATURE_ID leaves the connection's
                                        ' FeatureID as the factory set it.
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    'TO_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            ' The address is read as a Single. A value that cannot
                                            ' be converted throws and stops this table's remaining
                                            ' rows.
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    ' Set only when TO_FEATURE is non-null, so a node with no
                                    ' target keeps whatever ToConnection the new feature starts
                                    ' with.
                                    featureNODE.ToConnection = featureConnection
                                End If

                                ' DATUM records the import time, not the source value. DATUM is
                                ' also listed as a system column, so the copy loop cannot
                                ' overwrite it.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                ' Copies each editor column that is not a system column and that
                                ' also exists in the source table. Null source values are skipped
                                ' and leave the feature's default.
                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                ' The value is converted to text with CStr and
                                                ' assigned to the DataRow, which converts it to the
                                                ' column's own type. Unconvertible text throws and
                                                ' ends the table load.
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' The counter advances only for features actually added, which
                                ' keeps the numbering contiguous across skipped rows.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' The error is logged and the rest of k_uzel is abandoned. Features added before the
            ' failure stay in the table.
            GlobalWriteError("unEdImportObvebex4:LoadNodeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports enabled k_usek rows as link features in the same way as LoadNodeTable, with three
    ''' differences: the geometry is decoded as UsekObjekt, a missing SUB_TYPE becomes -1, and both
    ''' FROM and TO connections are built.
    ''' </summary>
    Private Sub LoadLinkTable(ByVal dbCon As OleDbConnection, ByRef sTableUsek As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            ' Only enabled pipes are read. FROM_FEATURE and TO_FEATURE must exist as columns,
            ' because they are accessed without a Columns.Contains check.
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM k_usek WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' Numbering continues from the current number of links in the table, as in the
                ' node loader.
                Dim pocetObjektu As Integer = sTableUsek.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTableUsek.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    ' Same change-only percentage reporting as the node loader.
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' A pipe whose UNEDID is already in the link table is skipped and not updated.
                    curUnedObjekty = sTableUsek.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' Link shapes are decoded as UsekObjekt geometry.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            ' The fallback style is built for POINT here, even though the geometry
                            ' is UsekObjekt.
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featureLINK As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featureLINK.Style = NewIGeoObjektStyle
                            featureLINK.sellaTiaID = curUNEDID
                            sTableUsek.FeatureAdd(featureLINK)

                            If featureLINK IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featureLINK.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A null SUB_TYPE becomes -1 for links.
                                    featureLINK.SubType = -1
                                Else
                                    featureLINK.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'from
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE") Is DBNull Then
                                    ' The FROM connection names the source table from
                                    ' FROM_FEATURE. Its id and address columns are optional and
                                    ' are read only when present and non-null.
                                    Dim featureConnectionFrom As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE")), "")

                                    'FROM_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnectionFrom.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID"))
                                        End If
                                    End If

                                    'FROM_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            ' FROM_FEATURE_ADDRESS is converted with CSng. A
                                            ' non-numeric value throws and is logged by the Catch
                                            ' at the end.
                                            featureConnectionFrom.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    ' Assigned only when FROM_FEATURE is non-null. The TO
                                    ' connection below is handled independently, so a link can end
                                    ' up with either end, both, or neither.
                                    featureLINK.FromConnection = featureConnectionFrom
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' The TO end is built with the same optional-column rules as
                                    ' the FROM end.
                                    Dim featureConnectionTo As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnectionTo.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    'TO_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnectionTo.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featureLINK.ToConnection = featureConnectionTo
                                End If

                                ' The import time is stamped into DATUM before the attribute copy,
                                ' which cannot overwrite it because DATUM is a system column.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                ' Attribute copy with the same column filter as the node loader.
                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' Advanced only after a link was added.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' A failure ends the pipe import. The remaining tables are still attempted by
            ' OpenObvebex4File.
            GlobalWriteError("unEdImportObvebex4:LoadLinkTable", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Imports enabled k_cerpadlo rows into the pump table. The steps match LoadLinkTable: shapes
    ''' are decoded as UsekObjekt, a null SUB_TYPE becomes -1, and optional FROM and TO connections
    ''' are built from the row.
    ''' </summary>
    Private Sub LoadPumpTable(ByVal dbCon As OleDbConnection, ByRef sTableCS As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM k_cerpadlo WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' The pump table's current feature count seeds the numbering of new pumps.
                Dim pocetObjektu As Integer = sTableCS.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTableCS.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' An existing pump with the same UNEDID causes the row to be skipped.
                    curUnedObjekty = sTableCS.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' Pump shapes are decoded with the UsekObjekt geometry kind, the same
                            ' as pipes.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                ' Style blobs of length 0 or 1 are ignored, and the POINT default
                                ' follows.
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featurePUMP As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featurePUMP.Style = NewIGeoObjektStyle
                            featurePUMP.sellaTiaID = curUNEDID
                            sTableCS.FeatureAdd(featurePUMP)

                            If featurePUMP IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featurePUMP.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A null SUB_TYPE becomes -1.
                                    featurePUMP.SubType = -1
                                Else
                                    featurePUMP.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'from
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE") Is DBNull Then
                                    ' The FROM connection takes its table name from FROM_FEATURE.
                                    ' FROM_FEATURE_ID and FROM_FEATURE_ADDRESS are applied only
                                    ' when those columns exist and are non-null.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE")), "")

                                    'FROM_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID"))
                                        End If
                                    End If

                                    'FROM_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featurePUMP.FromConnection = featureConnection
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' The TO connection is built separately, with its own variable
                                    ' scope inside this If block.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    'TO_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featurePUMP.ToConnection = featureConnection
                                End If

                                ' DATUM receives the current time for each imported pump.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                ' Copies the remaining matching, non-null attribute columns as
                                ' text.
                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' Logs and ends the pump import. Pumps already added remain in the table.
            GlobalWriteError("unEdImportObvebex4:LoadPumpTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports enabled k_preliv rows into the weir table. Geometry decoding, duplicate skipping,
    ''' default style, the -1 subtype default and both connections follow LoadPumpTable.
    ''' </summary>
    Private Sub LoadWeirTable(ByVal dbCon As OleDbConnection, ByRef sTableOK As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM k_preliv WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' New weirs are numbered from the weir table's current feature count upward.
                Dim pocetObjektu As Integer = sTableOK.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTableOK.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' The UNEDID lookup makes re-importing the same file add no second copy of a
                    ' weir.
                    curUnedObjekty = sTableOK.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' Weir shapes use the UsekObjekt geometry kind.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featureWEIR As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featureWEIR.Style = NewIGeoObjektStyle
                            featureWEIR.sellaTiaID = curUNEDID
                            sTableOK.FeatureAdd(featureWEIR)

                            If featureWEIR IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featureWEIR.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A null SUB_TYPE becomes -1.
                                    featureWEIR.SubType = -1
                                Else
                                    featureWEIR.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'from
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE") Is DBNull Then
                                    ' The FROM connection is filled from FROM_FEATURE and, when
                                    ' those columns exist, from FROM_FEATURE_ID and
                                    ' FROM_FEATURE_ADDRESS.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE")), "")

                                    'FROM_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID"))
                                        End If
                                    End If

                                    'FROM_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featureWEIR.FromConnection = featureConnection
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' The TO connection follows the same optional-column checks.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    'TO_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featureWEIR.ToConnection = featureConnection
                                End If

                                ' DATUM is set to the import time for each new weir.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' The counter moves only for added weirs.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' The error is logged with this method's name, and the weir import stops at the
            ' failing row.
            GlobalWriteError("unEdImportObvebex4:LoadWeirTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports enabled k_otvor rows into the orifice table with the same steps as LoadWeirTable:
    ''' UNEDID skip, UsekObjekt geometry, style or POINT default, subtype default -1, FROM and TO
    ''' connections, and the attribute copy.
    ''' </summary>
    Private Sub LoadOrificeTable(ByVal dbCon As OleDbConnection, ByRef sTableOtvor As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM k_otvor WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' Numbering starts at the orifice table's existing feature count.
                Dim pocetObjektu As Integer = sTableOtvor.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTableOtvor.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' Rows whose UNEDID is already in the orifice table are skipped without being
                    ' updated.
                    curUnedObjekty = sTableOtvor.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' Orifice shapes are decoded as UsekObjekt.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featureORIFICE As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featureORIFICE.Style = NewIGeoObjektStyle
                            featureORIFICE.sellaTiaID = curUNEDID
                            sTableOtvor.FeatureAdd(featureORIFICE)

                            If featureORIFICE IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featureORIFICE.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A null SUB_TYPE becomes -1.
                                    featureORIFICE.SubType = -1
                                Else
                                    featureORIFICE.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'from
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE") Is DBNull Then
                                    ' Builds the FROM connection from FROM_FEATURE, with optional
                                    ' id and address.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE")), "")

                                    'FROM_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ID"))
                                        End If
                                    End If

                                    'FROM_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("FROM_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("FROM_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featureORIFICE.FromConnection = featureConnection
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' Builds the TO connection from TO_FEATURE, with optional id
                                    ' and address.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    'TO_FEATURE_ADDRESS
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureAddress = CSng(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ADDRESS"))
                                        End If
                                    End If

                                    featureORIFICE.ToConnection = featureConnection
                                End If

                                ' The import time goes into DATUM.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' Advanced after each orifice that was added.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' Logged with this method's name. Orifices added before the error remain.
            GlobalWriteError("unEdImportObvebex4:LoadOrificeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports enabled povodi rows into the catchment table as polygon features. Only a TO
    ''' connection is read, and only its id (no address). A null SUB_TYPE becomes -1.
    ''' </summary>
    Private Sub LoadCatchmentTable(ByVal dbCon As OleDbConnection, ByRef sTablePovodi As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM povodi WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' Catchment numbering continues from the table's current feature count.
                Dim pocetObjektu As Integer = sTablePovodi.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTablePovodi.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' A catchment with an existing UNEDID is skipped.
                    curUnedObjekty = sTablePovodi.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' Catchment shapes are decoded as enumPolygon geometry.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.enumPolygon)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            ' The fallback style is the POINT style, the same default the other
                            ' fixed loaders use.
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featurePOLYGON As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featurePOLYGON.Style = NewIGeoObjektStyle
                            featurePOLYGON.sellaTiaID = curUNEDID
                            sTablePovodi.FeatureAdd(featurePOLYGON)

                            If featurePOLYGON IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featurePOLYGON.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    featurePOLYGON.SubType = -1
                                Else
                                    featurePOLYGON.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' Only the TO side is read for catchments. FROM_FEATURE is not
                                    ' accessed at all, so the povodi table needs no FROM columns.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        ' Only TO_FEATURE_ID is transferred. A TO_FEATURE_ADDRESS
                                        ' column, if present, is not read here and is not copied
                                        ' as an attribute either, because it is a system column.
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    featurePOLYGON.ToConnection = featureConnection
                                End If

                                ' DATUM receives the import time.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' Advanced only when a catchment was added.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' The error is logged, and the catchment import ends at the failing row.
            GlobalWriteError("unEdImportObvebex4:LoadCatchmentTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports enabled uzlovy_vtok rows into the node-inflow table. The steps mirror
    ''' LoadCatchmentTable: the same geometry kind, a TO connection with its id only, and a subtype
    ''' default of -1.
    ''' </summary>
    Private Sub LoadPointInflowTable(ByVal dbCon As OleDbConnection, ByRef sTableUzlovyVtok As IFeatureTable, ByRef list_of_existing_UNEDID As List(Of String))
        Try
            Dim dbTabulka As DataTable = GetDataTable(dbCon, "SELECT * FROM uzlovy_vtok WHERE ENABLED=True")
            If dbTabulka.Rows.Count > 0 Then
                Dim curUNEDID As String = String.Empty
                Dim curUnedObjekty As List(Of IFeature) = Nothing
                Dim max As Integer = dbTabulka.Rows.Count - 1
                ' Numbering starts from the inflow table's existing feature count.
                Dim pocetObjektu As Integer = sTableUzlovyVtok.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim systableColumnList() As String = sTableUzlovyVtok.ColumnNames
                Dim maxSystableColumnList As Integer = systableColumnList.Length - 1

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For zaznamIndex As Integer = 0 To max Step 1
                    If Math.Round(100 * zaznamIndex / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * zaznamIndex / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    curUNEDID = dbTabulka.Rows(zaznamIndex).Item("UNEDID").ToString
                    ' Inflows whose UNEDID already exists in the target table are skipped.
                    curUnedObjekty = sTableUzlovyVtok.SelectFeatures(String.Format("UNEDID='{0}'", curUNEDID))

                    'pokud uzel neexistuje, pak ho pridam
                    If curUnedObjekty Is Nothing OrElse curUnedObjekty.Count = 0 Then
                        'shape
                        If TypeOf (dbTabulka.Rows(zaznamIndex).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = dbTabulka.Rows(zaznamIndex).Item("SHAPE")
                            objectId = 0
                            ' The shape is decoded with the enumPolygon geometry kind, the same
                            ' call the catchment loader makes.
                            Dim curIGeoObjekt As IGraphicObject = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.enumPolygon)

                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            If dbTabulka.Rows(zaznamIndex).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = dbTabulka.Rows(zaznamIndex).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            If NewIGeoObjektStyle Is Nothing Then NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            'emd of style

                            Dim featurePOINT As IFeature = unEdImportMain.objFactory.GetNewFeature(curIGeoObjekt, pocetObjektu, (pocetObjektu + 1).ToString)
                            featurePOINT.Style = NewIGeoObjektStyle
                            featurePOINT.sellaTiaID = curUNEDID
                            sTableUzlovyVtok.FeatureAdd(featurePOINT)

                            If featurePOINT IsNot Nothing Then
                                Dim rowAttributessystableDatabaze As DataRow = featurePOINT.DataRow

                                'SUB_TYPE
                                If dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    featurePOINT.SubType = -1
                                Else
                                    featurePOINT.SubType = dbTabulka.Rows(zaznamIndex).Item("SUB_TYPE")
                                End If

                                'to
                                If Not TypeOf dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE") Is DBNull Then
                                    ' Only TO_FEATURE and TO_FEATURE_ID are read for inflows.
                                    Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE")), "")

                                    'TO_FEATURE_ID
                                    If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains("TO_FEATURE_ID") Then
                                        If dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                            featureConnection.FeatureID = CStr(dbTabulka.Rows(zaznamIndex).Item("TO_FEATURE_ID"))
                                        End If
                                    End If

                                    featurePOINT.ToConnection = featureConnection
                                End If

                                ' DATUM is stamped with the import time.
                                rowAttributessystableDatabaze.Item("DATUM") = Date.Now

                                For columnindex As Integer = 0 To maxSystableColumnList Step 1
                                    If Not array_of_system_columns.Contains(systableColumnList(columnindex)) Then 'atributy
                                        If dbTabulka.Rows(zaznamIndex).Table.Columns.Contains(systableColumnList(columnindex)) Then
                                            If Not TypeOf (dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex))) Is DBNull Then
                                                rowAttributessystableDatabaze.Item(systableColumnList(columnindex)) = CStr(dbTabulka.Rows(zaznamIndex).Item(systableColumnList(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' The counter advances only for added inflows.
                                pocetObjektu += 1
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' The error is logged, and the remaining inflow rows are abandoned.
            GlobalWriteError("unEdImportObvebex4:LoadPointInflowTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Merges every row of a non-spatial table into the editor table of the same name, without
    ''' updating existing rows. A source row is appended only when no existing row shares its key
    ''' value, and the key column is chosen from the columns both tables have.
    ''' </summary>
    Private Sub LoadDataTable(ByVal dbCon As OleDbConnection, ByVal table_name As String)
        Try
            ' Unlike the feature loaders, there is no ENABLED filter here, so every row of the
            ' table is considered.
            Dim dbTabulka As DataTable = GetDataTable(dbCon, String.Format("SELECT * FROM {0}", table_name))
            If dbTabulka.Rows.Count > 0 Then
                ' The target is the DataTable behind the editor table of the same name, and new
                ' rows are added to it directly.
                Dim table_existing As DataTable = unEdImportMain.unEdService.Table(table_name).DataTable
                If table_existing IsNot Nothing Then
                    Dim table_rows() As DataRow = Nothing
                    Dim new_row As DataRow = Nothing
                    Dim max As Integer = dbTabulka.Rows.Count - 1
                    ' The target's columns decide which values are copied. Source columns the
                    ' target lacks are ignored.
                    Dim max_column As Integer = table_existing.Columns.Count - 1
                    For index As Integer = 0 To max Step 1
                        'Filename for c_profil_nazev may be following: hodnota for both
                        If table_existing.Columns.Contains("hodnota") AndAlso dbTabulka.Columns.Contains("hodnota") Then
                            ' Numeric keys are formatted without quotes. A row with hodnota 250
                            ' gives the filter "hodnota = 250". A null key produces "hodnota = ",
                            ' which Select rejects, ending this table in the Catch.
                            table_rows = table_existing.Select(String.Format("hodnota = {0}", dbTabulka.Rows(index).Item("hodnota")))
                        ElseIf table_existing.Columns.Contains("figure") AndAlso dbTabulka.Columns.Contains("figure") Then
                            ' The pairs are tried in a fixed order: hodnota with hodnota, figure
                            ' with figure, then the two mixed pairs. The first pair present in
                            ' both tables wins.
                            table_rows = table_existing.Select(String.Format("figure = {0}", dbTabulka.Rows(index).Item("figure")))
                        ElseIf table_existing.Columns.Contains("hodnota") AndAlso dbTabulka.Columns.Contains("figure") Then
                            ' Handles a target keyed by hodnota and a source keyed by figure. The
                            ' source value is matched against the target's column.
                            table_rows = table_existing.Select(String.Format("hodnota = {0}", dbTabulka.Rows(index).Item("figure")))
                        ElseIf table_existing.Columns.Contains("figure") AndAlso dbTabulka.Columns.Contains("hodnota") Then
                            table_rows = table_existing.Select(String.Format("figure = {0}", dbTabulka.Rows(index).Item("hodnota")))
                            'Filename for c_material may be following: name for both
                        ElseIf table_existing.Columns.Contains("nazev") AndAlso dbTabulka.Columns.Contains("nazev") Then
                            ' Text keys are quoted, with each apostrophe doubled for the Select
                            ' syntax. The name O'Neil becomes nazev = 'O''Neil'.
                            table_rows = table_existing.Select(String.Format("nazev = '{0}'", dbTabulka.Rows(index).Item("nazev").ToString.Replace("'", "''")))
                        ElseIf table_existing.Columns.Contains("name") AndAlso dbTabulka.Columns.Contains("name") Then
                            ' The name and nazev pairs follow the same order as the numeric pairs:
                            ' same name first, then the mixed combinations.
                            table_rows = table_existing.Select(String.Format("name = '{0}'", dbTabulka.Rows(index).Item("name").ToString.Replace("'", "''")))
                        ElseIf table_existing.Columns.Contains("nazev") AndAlso dbTabulka.Columns.Contains("name") Then
                            table_rows = table_existing.Select(String.Format("nazev = '{0}'", dbTabulka.Rows(index).Item("name").ToString.Replace("'", "''")))
                        ElseIf table_existing.Columns.Contains("name") AndAlso dbTabulka.Columns.Contains("nazev") Then
                            table_rows = table_existing.Select(String.Format("name = '{0}'", dbTabulka.Rows(index).Item("nazev").ToString.Replace("'", "''")))
                        Else
                            ' With no shared key column, every source row counts as new and is
                            ' appended, so a repeated import adds the rows again.
                            table_rows = Nothing
                        End If

                        ' Only rows without a match are inserted. A matching row in the target is
                        ' left exactly as it was.
                        If table_rows Is Nothing OrElse table_rows.Length = 0 Then
                            new_row = table_existing.NewRow
                            For index_col As Integer = 0 To max_column Step 1
                                ' Copies each target column that also exists in the source, except
                                ' OBJECTID, which the target table is left to supply itself.
                                If dbTabulka.Columns.Contains(table_existing.Columns(index_col).ColumnName) AndAlso Not table_existing.Columns(index_col).ColumnName.Equals("OBJECTID") Then
                                    new_row(table_existing.Columns(index_col).ColumnName) = dbTabulka.Rows(index).Item(table_existing.Columns(index_col).ColumnName)
                                End If
                            Next
                            ' Adding the row enforces the target's constraints. A violation throws
                            ' and ends this table's merge through the Catch.
                            table_existing.Rows.Add(new_row)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The table name is passed to the error log so the failing table can be identified.
            ' The caller goes on to the next lookup table.
            GlobalWriteError("unEdImportObvebex4:LoadDataTable", ex, table_name)
        End Try
    End Sub

    ''' <summary>
    ''' Generic feature import used by OpenObvebex4File_General. Geometry and default style depend on
    ''' feature_type, and the enabled filter is applied in memory with DataTable.Select instead of
    ''' in SQL. This method has no exception handler of its own.
    ''' </summary>
    Private Sub LoadFeatureTable(ByVal dbCon As OleDbConnection, ByVal table_name As String, ByVal feature_type As enumFeatureType)
        ' Select on the returned table never yields Nothing, only a possibly empty array. If
        ' GetDataTable itself returns Nothing, the Select call throws to the caller.
        Dim rows() As DataRow = GetDataTable(dbCon, String.Format("SELECT * FROM {0}", table_name)).Select("ENABLED=True")
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
            ' The editor table with the same name receives the features. If the service returns
            ' Nothing, the rows are silently not imported.
            Dim feature_table As IFeatureTable = unEdImportMain.unEdService.Table(table_name)

            If feature_table IsNot Nothing Then
                Dim eUnedID As String = String.Empty
                Dim eUnedFeature As List(Of IFeature) = Nothing
                Dim max As Integer = rows.Count - 1
                ' As in the fixed loaders, new features are numbered from the table's current
                ' feature count.
                Dim feature_count As Integer = feature_table.Features.Count
                Dim prgs_rs As Integer = 0
                Dim objectId As Integer = 0
                Dim feature_columns() As String = feature_table.ColumnNames
                Dim max_column As Integer = feature_columns.Length - 1
                Dim target_column_exists As Boolean = False

                unEdImportMain.unEdService.ProgressValue(prgs_rs)
                For index As Integer = 0 To max Step 1
                    If Math.Round(100 * index / (max + 1)) <> prgs_rs Then
                        prgs_rs = Math.Round(100 * index / (max + 1))
                        unEdImportMain.unEdService.ProgressValue(prgs_rs)
                    End If

                    ' UNEDID is read from each enabled row and used both for the duplicate check
                    ' and as the new feature's id.
                    eUnedID = rows(index).Item("UNEDID").ToString
                    ' An existing feature with the same UNEDID causes the row to be skipped rather
                    ' than merged.
                    eUnedFeature = feature_table.SelectFeatures(String.Format("UNEDID='{0}'", eUnedID))

                    'pokud uzel neexistuje, pak ho pridam
                    If eUnedFeature Is Nothing OrElse eUnedFeature.Count = 0 Then
                        'shape
                        If TypeOf (rows(index).Item("SHAPE")) Is Byte() Then
                            Dim cArray As Byte() = rows(index).Item("SHAPE")
                            objectId = 0
                            Dim NewIGeoObjekt As IGraphicObject = Nothing
                            ' Maps the feature type to a geometry kind: Point to POINT, Edge to
                            ' UsekObjekt, Region to enumPolygon, enumText to enumText.
                            If feature_type = sellaTia.TypeLib.enumFeatureType.Point Then
                                NewIGeoObjekt = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.POINT)
                            ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.Edge Then
                                NewIGeoObjekt = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                            ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.Region Then
                                NewIGeoObjekt = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.enumPolygon)
                            ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.enumText Then
                                NewIGeoObjekt = unEdImportMain.unEdService.GetGraphicObject_DatabaseByteArray(objectId, cArray, sellaTia.TypeLib.enumGraphicObjectType.enumText)
                            End If
                            'version with new style
                            Dim NewIGeoObjektStyle As IGraphicObjectStyle = Nothing
                            ' A style blob is decoded only when STYLE is non-null and longer than
                            ' one byte, as in the fixed loaders.
                            If rows(index).Item("STYLE").GetType IsNot GetType(System.DBNull) Then
                                cArray = rows(index).Item("STYLE")
                                If cArray.Length > 1 Then
                                    NewIGeoObjektStyle = unEdImportMain.unEdService.GetGraphicObjectStyle_DatabaseByteArray(cArray)
                                End If
                            End If
                            ' Without a usable style blob, the default style uses the same
                            ' geometry kind as the decoding step, rather than always POINT.
                            If NewIGeoObjektStyle Is Nothing Then
                                If feature_type = sellaTia.TypeLib.enumFeatureType.Point Then
                                    NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                                ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.Edge Then
                                    NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                                ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.Region Then
                                    NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.enumPolygon)
                                ElseIf feature_type = sellaTia.TypeLib.enumFeatureType.enumText Then
                                    NewIGeoObjektStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.enumText)
                                End If
                            End If


                            ' The feature is numbered from the running count, and its one-based
                            ' string is passed alongside.
                            Dim feature As IFeature = unEdImportMain.objFactory.GetNewFeature(NewIGeoObjekt, feature_count, (feature_count + 1).ToString)
                            feature.Style = NewIGeoObjektStyle
                            feature.sellaTiaID = eUnedID
                            feature_table.FeatureAdd(feature)

                            If feature IsNot Nothing Then
                                Dim feature_attributes As DataRow = feature.DataRow

                                'SUB_TYPE
                                If rows(index).Item("SUB_TYPE").GetType Is GetType(System.DBNull) Then
                                    ' A null SUB_TYPE becomes -1 for every feature type here,
                                    ' including points.
                                    feature.SubType = -1
                                Else
                                    feature.SubType = rows(index).Item("SUB_TYPE")
                                End If

                                'from
                                If feature_type = sellaTia.TypeLib.enumFeatureType.Edge Then
                                    ' Only Edge features get a FROM connection, so FROM_FEATURE is
                                    ' read only from edge tables. Point, Region and text tables
                                    ' need no FROM columns.
                                    If Not TypeOf rows(index).Item("FROM_FEATURE") Is DBNull Then
                                        Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(rows(index).Item("FROM_FEATURE")), "")

                                        'FROM_FEATURE_ID
                                        If rows(index).Table.Columns.Contains("FROM_FEATURE_ID") Then
                                            If rows(index).Item("FROM_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                                featureConnection.FeatureID = CStr(rows(index).Item("FROM_FEATURE_ID"))
                                            End If
                                        End If

                                        'FROM_FEATURE_ADDRESS
                                        If rows(index).Table.Columns.Contains("FROM_FEATURE_ADDRESS") Then
                                            If rows(index).Item("FROM_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                                featureConnection.FeatureAddress = CSng(rows(index).Item("FROM_FEATURE_ADDRESS"))
                                            End If
                                        End If

                                        feature.FromConnection = featureConnection
                                    End If
                                End If


                                'to
                                If Not TypeOf rows(index).Item("TO_FEATURE") Is DBNull Then
                                    ' target_column_exists is reset to True for each row. Only
                                    ' point features have it narrowed below.
                                    target_column_exists = True
                                    If feature_type = sellaTia.TypeLib.enumFeatureType.Point Then
                                        ' For points, the connection is created only when the
                                        ' TO_FEATURE value names a table the service holds. A node
                                        ' pointing to an unknown table gets no ToConnection.
                                        target_column_exists = unEdImportMain.unEdService.Tables.ContainsKey(CStr(rows(index).Item("TO_FEATURE")))
                                    End If
                                    If target_column_exists Then
                                        ' The TO connection carries the target table name, and,
                                        ' when present and non-null, the target id and the
                                        ' address.
                                        Dim featureConnection As IFeatureConnection = unEdImportMain.objFactory.GetNewFeatureConnection(CStr(rows(index).Item("TO_FEATURE")), "")

                                        'TO_FEATURE_ID
                                        If rows(index).Table.Columns.Contains("TO_FEATURE_ID") Then
                                            If rows(index).Item("TO_FEATURE_ID").GetType IsNot GetType(System.DBNull) Then
                                                featureConnection.FeatureID = CStr(rows(index).Item("TO_FEATURE_ID"))
                                            End If
                                        End If

                                        'TO_FEATURE_ADDRESS
                                        If rows(index).Table.Columns.Contains("TO_FEATURE_ADDRESS") Then
                                            If rows(index).Item("TO_FEATURE_ADDRESS").GetType IsNot GetType(System.DBNull) Then
                                                featureConnection.FeatureAddress = CSng(rows(index).Item("TO_FEATURE_ADDRESS"))
                                            End If
                                        End If

                                        feature.ToConnection = featureConnection
                                    End If
                                End If

                                ' DATUM is stamped with the import time. Because DATUM is a system
                                ' column, the attribute loop cannot replace it.
                                feature_attributes.Item("DATUM") = Date.Now

                                ' Copies non-system columns that exist in the source and are
                                ' non-null, converted to text, into the feature's attribute row.
                                For columnindex As Integer = 0 To max_column Step 1
                                    If Not array_of_system_columns.Contains(feature_columns(columnindex)) Then 'atributy
                                        If rows(index).Table.Columns.Contains(feature_columns(columnindex)) Then
                                            If Not TypeOf (rows(index).Item(feature_columns(columnindex))) Is DBNull Then
                                                feature_attributes.Item(feature_columns(columnindex)) = CStr(rows(index).Item(feature_columns(columnindex)))
                                            End If
                                        End If
                                    End If
                                Next

                                ' Advanced only for features actually added, so skipped rows leave
                                ' no gaps in the numbering.
                                feature_count += 1
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the import plan in the order the service lists its tables, with each table's feature
    ''' type and description. Returns Nothing rather than an empty list when the service reports no
    ''' tables.
    ''' </summary>
    Private Function GetListOfTablesToImport() As List(Of StructTableToImport)
        Dim list_of_tables As List(Of StructTableToImport) = Nothing
        Dim list_of_table_names As List(Of String) = unEdImportMain.unEdService.GetListOfTableNames
        If list_of_table_names IsNot Nothing AndAlso list_of_table_names.Count > 0 Then
            list_of_tables = New List(Of StructTableToImport)
            For index As Integer = 0 To list_of_table_names.Count - 1
                Dim table_import As New StructTableToImport
                table_import.Name = list_of_table_names.Item(index)
                ' Each name is looked up in the service twice, once for the type and once for the
                ' description.
                table_import.FeatureType = unEdImportMain.unEdService.Table(list_of_table_names.Item(index)).FeatureType
                table_import.Description = unEdImportMain.unEdService.Table(list_of_table_names.Item(index)).Description
                list_of_tables.Add(table_import)
            Next
        End If
        Return list_of_tables
    End Function

    ''' <summary>
    ''' Appends one report section: the title line, one line per string, then a blank line. With
    ''' title "Pipes" and ["A1","B2"] the section is "Pipes", "A1", "B2", "". sb is ByRef so a
    ''' Nothing builder can be created here and handed back to the caller.
    ''' </summary>
    Private Sub AddListOfStringToStringBuilder(ByVal title As String, ByVal list_of_string As List(Of String), ByRef sb As Text.StringBuilder)
        Try
            'tiskni do StringBuilder
            If sb Is Nothing Then
                ' Creating the builder here is what turns the caller's sb_report from Nothing into
                ' a value, which later triggers writing the report file.
                sb = New Text.StringBuilder
            End If
            sb.AppendLine(title)

            For i As Integer = 0 To list_of_string.Count - 1 Step 1
                sb.AppendLine(list_of_string.Item(i))
            Next

            ' The empty line separates this section from the next one in the report.
            sb.AppendLine(String.Empty)

        Catch ex As Exception
            ' A failure is logged only. The caller's builder keeps whatever was appended before
            ' the error.
            GlobalWriteError("unEdImportObvebex4:AddListOfStringToStringBuilder", ex, "")
        End Try

    End Sub
#End Region

End Module
