' Writes the editor's in-memory settings into fixed tables of an OLE DB database: connectivity
' rules, layout grids with their objects, report layouts with their objects, and column captions.
' Each save method first deletes every row of its tables and then rewrites them from a
' module-level collection, numbering primary keys from 1 in collection order. Child rows point to
' their parent through that same running number, so the parent pass and the child pass must
' enumerate the collection in the same order. UpdateGeneralTable rebuilds or updates one feature
' table from its DataTable, using CorrectDeleteAndUpdateCommand and GetCopyOfOleDbParameter to
' make delete and update statements match on key columns only.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ogr = OSGeo.OGR
Imports gdal = OSGeo.GDAL
Imports ogrConst = OSGeo.OGR.Ogr
Imports osr = OSGeo.OSR
Imports ClipperLib
Imports sellaTia.TypeLib

Partial Module unEdDataADO

#Region "Save to a pre-set template Geodatabase"

#Region "Save non-spatial tables"
#Region "Save connectivity rules"
    ''' <summary>
    ''' Rewrites unEd_ConnectivityRules from objConRules with one INSERT per rule. The three feature
    ''' names are passed as ? parameters, and the numeric fields are joined into the SQL text. A
    ''' feature type equal to -999999 is written as SQL null.
    ''' </summary>
    Private Sub SaveConnectivityRulesTable(ByVal dbCon As OleDbConnection)
        'update the connectivity rules 
        Dim cmd As OleDbCommand = Nothing
        Try
            ' The delete runs before the empty check, so an empty rule list leaves the table empty
            ' instead of keeping the old rules.
            Dim strSQL As String = "DELETE FROM unEd_ConnectivityRules;"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()

            If objConRules.Count = 0 Then Return
            ' The MDI form is found by name only so its progress bar can be moved during the loop.
            Dim frm As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
            For i As Integer = 0 To objConRules.Count - 1
                Dim objR As structConnectivityRules = objConRules.Item(i)
                Dim str_from_feature_type As String = "null"
                If objR.from_feature_type <> -999999 Then str_from_feature_type = objR.from_feature_type.ToString
                Dim str_to_feature_type As String = "null"
                If objR.to_feature_type <> -999999 Then str_to_feature_type = objR.to_feature_type.ToString
                Dim str_via_feature_type As String = "null"
                If objR.via_feature_type <> -999999 Then str_via_feature_type = objR.via_feature_type.ToString
                ' prim_key is i + 1, so keys run from 1 to Count in list order and are renumbered
                ' on every save.
                strSQL = "INSERT INTO unEd_ConnectivityRules (prim_key, from_feature, from_feature_type, to_feature, " & _
                         "to_feature_type, via_feature, via_feature_type, to_edge_feature_action, cardinality, " & _
                         "on_edit_apply, on_create_apply) VALUES (" & CStr(i + 1) & ", ?, " & _
                         str_from_feature_type & ", ?, " & str_to_feature_type & ", ?, " & _
                         str_via_feature_type & ", " & CStr(objR.to_edge_feature_action) & _
                         ", " & CStr(objR.cardinality) & ", " & CStr(objR.on_edit_apply) & ", " & CStr(objR.on_create_apply) & ");"
                cmd = New OleDbCommand(strSQL, dbCon)
                ' OLE DB binds ? marks by position and not by name, so these three calls must stay
                ' in the order from, to, via. A Nothing name is stored as an empty string, not as
                ' null.
                cmd.Parameters.AddWithValue("@from_feature", If(objR.from_feature, String.Empty))
                cmd.Parameters.AddWithValue("@to_feature", If(objR.to_feature, String.Empty))
                cmd.Parameters.AddWithValue("@via_feature", If(objR.via_feature, String.Empty))
                cmd.ExecuteNonQuery()
                ' With 3 rules, the first pass gives 100 * 1 / 3 = 33.33, stored as 33 on the
                ' integer bar, and the last pass gives exactly 100.
                frm.progress.Value = (100 * (i + 1) / objConRules.Count)
                objR = Nothing
            Next i
            '
        Catch ex As Exception
            ' Errors are logged and not rethrown. A failing insert ends the loop, and the rules
            ' already inserted stay in the table.
            GlobalWriteError("unEdDataADO:SaveConnectivityRulesTable", ex, "", "unEd")
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
        End Try
    End Sub
#End Region '

#Region "Save Layout Grids"
    ''' <summary>
    ''' Two passes over objGrids. The first writes one unEd_Grids row per grid, with prim_key 1..n
    ''' in enumeration order. The second writes unEd_GridObjects rows whose grid_prim_key is the
    ''' same counter, so objGrids must not change between the passes. Object keys restart at 1
    ''' inside each grid, so a grid object is identified by grid_prim_key together with prim_key.
    ''' </summary>
    Private Sub SaveLayoutGridsTable(ByVal dbCon As OleDbConnection)
        'update the layout grids 
        Dim cmd As OleDbCommand = Nothing
        Dim dt As DataTable = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim cb As OleDbCommandBuilder = Nothing
        Dim strSQL As String
        Try
            ' Both tables are cleared before the empty check, so an empty dictionary leaves both
            ' of them empty.
            strSQL = "DELETE FROM unEd_Grids;"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()
            strSQL = "DELETE FROM unEd_GridObjects;"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()

            If objGrids.Count = 0 Then Return   'just in case
            ' The SELECT only gives the adapter its schema and lets the command builder produce an
            ' INSERT. The table was just emptied, so the filled DataTable has no rows and Update
            ' sends inserts only.
            strSQL = "SELECT * FROM unEd_Grids order by prim_key"
            da = New OleDb.OleDbDataAdapter(strSQL, dbCon)
            cb = New OleDb.OleDbCommandBuilder(da)
            dt = New DataTable()
            da.Fill(dt)
            Dim i As Integer = 1
            Dim frm As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
            For Each keyPair As KeyValuePair(Of String, structGrid) In objGrids
                Dim dr As DataRow = dt.NewRow
                Dim objGrid As structGrid = keyPair.Value
                'set primary key and grid name
                dr.Item("prim_key") = i
                dr.Item("name") = objGrid.name
                '
                dr("STYLE") = GetByteArrayFromGraphicObjectStyle(objGrid.rect_style)
                dr.Item("TEXT_STYLE") = GetByteArrayFromGraphicObjectStyle(objGrid.text_style)
                objGrid = Nothing
                '
                dt.Rows.Add(dr)
                frm.progress.Value = (100 * i / objGrids.Count)
                i += 1
            Next
            ' Each row added above is in the Added state, so Update sends one builder-generated
            ' INSERT per grid.
            da.Update(dt)

            'update grid objects
            strSQL = "SELECT * FROM unEd_GridObjects order by prim_key"
            ' A second adapter and builder are created for the objects table, because the
            ' builder's commands belong to the SELECT of one table.
            da = New OleDb.OleDbDataAdapter(strSQL, dbCon)
            cb = New OleDb.OleDbCommandBuilder(da)
            dt = New DataTable()
            da.Fill(dt)
            i = 1
            For Each keyPair As KeyValuePair(Of String, structGrid) In objGrids
                Dim strGrid As structGrid = keyPair.Value
                ' A grid with no objects adds no rows, but i still advances below. This keeps the
                ' counter equal to the prim_key that grid got in the first pass.
                If strGrid.grid.Count > 0 Then
                    For gr As Integer = 0 To strGrid.grid.Count - 1
                        Dim dr As DataRow = dt.NewRow
                        Dim strGridObject As structGridObjects = strGrid.grid.Item(gr)
                        dr.Item("grid_prim_key") = i
                        ' A second grid holding three objects gives the rows (grid_prim_key 2,
                        ' prim_key 1), (2, 2) and (2, 3).
                        dr.Item("prim_key") = gr + 1 'primary key
                        dr.Item("name") = strGridObject.name
                        dr.Item("description") = strGridObject.description
                        '
                        dr("SHAPE") = GetWKBByteArrayFromGraphicObject(strGridObject.graphic_object)
                        strGridObject = Nothing
                        '
                        dt.Rows.Add(dr)
                    Next gr
                End If
                strGrid = Nothing
                ' Progress is reported once per grid, not once per object.
                frm.progress.Value = (100 * i / objGrids.Count)
                i += 1
            Next
            da.Update(dt)
            '
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:SaveLayoutGridsTable", ex, "", "unEd")
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
            If Not IsNothing(cb) Then cb.Dispose()
            If Not IsNothing(da) Then da.Dispose()
            If Not IsNothing(dt) Then dt.Dispose()
        End Try
    End Sub
#End Region '

#Region "Save ReportLayouts"
    ''' <summary>
    ''' The same two-pass pattern is applied to objReportLayouts. unEd_Layouts gets one row per
    ''' layout, numbered from 1. unEd_LayoutObjects gets one row per object, with layout_prim_key
    ''' set to the same counter and prim_key restarting at 1 inside each layout. Page size, margins,
    ''' folding mark and object rectangles are serialized with ObjectToByteArray.
    ''' </summary>
    Private Sub SaveReportLayoutsTable(ByVal dbCon As OleDbConnection)
        'update the layouts grids 
        Dim cmd As OleDbCommand = Nothing
        Dim dt As DataTable = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim cb As OleDbCommandBuilder = Nothing
        Dim strSQL As String
        Try
            ' Both tables are emptied before the check on objReportLayouts, so saving with no
            ' layouts clears both of them.
            strSQL = "DELETE FROM unEd_Layouts;"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()
            strSQL = "DELETE FROM unEd_LayoutObjects"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()

            If objReportLayouts.Count = 0 Then Return
            strSQL = "SELECT * FROM unEd_Layouts order by prim_key"
            da = New OleDb.OleDbDataAdapter(strSQL, dbCon)
            cb = New OleDb.OleDbCommandBuilder(da)
            dt = New DataTable()
            da.Fill(dt)
            Dim i As Integer = 1
            Dim frm As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
            For Each keyPair As KeyValuePair(Of String, unEdReportLayout) In objReportLayouts
                Dim dr As DataRow = dt.NewRow
                Dim objReportLayout As unEdReportLayout = keyPair.Value
                'set primary key and layout name
                dr.Item("prim_key") = i
                dr.Item("name") = objReportLayout.Name
                ' The layout type is stored as a byte. An enum value outside 0-255 makes CByte
                ' throw an OverflowException, which ends the save through the Catch below.
                dr.Item("type") = CByte(objReportLayout.Type)
                dr.Item("grid_name") = objReportLayout.GridName
                dr.Item("grid_index") = objReportLayout.GridIndex
                'page properties
                Dim s As Size = New Size(objReportLayout.Page.Width, objReportLayout.Page.Height)
                dr.Item("page_size") = ObjectToByteArray(s)
                dr.Item("page_name") = objReportLayout.Page.PaperName
                dr.Item("page_raw_kind") = objReportLayout.Page.RawKind
                '
                dr.Item("landscape") = objReportLayout.Landscape
                '
                dr.Item("margins") = ObjectToByteArray(objReportLayout.Margins)
                dr.Item("show_margins") = objReportLayout.ShowMargins
                '
                dr.Item("folding_mark") = ObjectToByteArray(objReportLayout.FoldingMark)
                dr.Item("show_folding_marks") = objReportLayout.ShowFoldingMark
                objReportLayout = Nothing
                dt.Rows.Add(dr)
                frm.progress.Value = (100 * i / objReportLayouts.Count)
                i += 1
            Next
            da.Update(dt)

            'update graphicObjects and primKeys
            strSQL = "SELECT * FROM unEd_LayoutObjects order by prim_key"
            da = New OleDb.OleDbDataAdapter(strSQL, dbCon)
            cb = New OleDb.OleDbCommandBuilder(da)
            dt = New DataTable()
            da.Fill(dt)
            i = 1
            For Each keyPair As KeyValuePair(Of String, unEdReportLayout) In objReportLayouts
                Dim objReportLayout As unEdReportLayout = keyPair.Value
                If objReportLayout.ListOfLayoutObjects.Count > 0 Then
                    For obj As Integer = 0 To objReportLayout.ListOfLayoutObjects.Count - 1
                        Dim dr As DataRow = dt.NewRow
                        Dim objLayoutObject As unEdLayoutObject = objReportLayout.ListOfLayoutObjects.Item(obj)
                        'set primary key
                        dr.Item("prim_key") = obj + 1
                        ' layout_prim_key repeats the parent counter i. It must stay in step with
                        ' the prim_key given to the same layout in the first pass.
                        dr.Item("layout_prim_key") = i
                        dr.Item("object_type") = CShort(objLayoutObject.Type)
                        '
                        Dim r As Rectangle
                        ' Position and size become one rectangle. A position of (10, 20) with size
                        ' 30 x 40 gives left 10, top 20, right 40 and bottom 60, so the stored
                        ' width and height are again 30 and 40.
                        r = Rectangle.FromLTRB(objLayoutObject.Position.X, objLayoutObject.Position.Y, _
                                               objLayoutObject.Position.X + objLayoutObject.Size.Width, _
                                               objLayoutObject.Position.Y + objLayoutObject.Size.Height)
                        dr.Item("position_size") = ObjectToByteArray(r)
                        dr.Item("show_frame") = objLayoutObject.ShowFrame
                        dr("STYLE") = GetByteArrayFromGraphicObjectStyle(objLayoutObject.Style)
                        dr("SHAPE") = GetWKBByteArrayFromGraphicObject(objLayoutObject.GraphicObject)
                        ' The file column depends on the object type. An Image object stores its
                        ' image serialized, or a blank 10 x 10 bitmap when it has none. A Document
                        ' object stores the bytes of the file named by OfficeFileName. Any other
                        ' type leaves the column at its default for a new row.
                        If objLayoutObject.Type = unEdDeclare.enumLayoutObjectType.Image Then
                            If Not IsNothing(objLayoutObject.Image) Then
                                dr.Item("file") = ObjectToByteArray(objLayoutObject.Image)
                            Else
                                Dim img As Image = New Bitmap(10, 10)
                                dr.Item("file") = ObjectToByteArray(img)
                            End If
                        ElseIf objLayoutObject.Type = unEdDeclare.enumLayoutObjectType.Document Then
                            If objLayoutObject.OfficeFileName.Length > 0 AndAlso Not IsNothing(objLayoutObject.Image) Then
                                ' The document bytes are read from disk when the save runs, so the
                                ' file must still exist at that path.
                                dr.Item("file") = FileToByteArray(objLayoutObject.OfficeFileName)
                            End If
                        End If
                        dr.Item("obj_name") = objLayoutObject.ObjName
                        dr.Item("obj_index") = objLayoutObject.ObjIndex
                        dr.Item("plan_scale") = objLayoutObject.PlanScale
                        objLayoutObject = Nothing
                        dt.Rows.Add(dr)
                    Next obj
                End If
                ' Progress advances once per layout, and i must advance even for a layout without
                ' objects so the later layouts keep matching keys.
                frm.progress.Value = (100 * i / objReportLayouts.Count)
                i += 1
            Next
            da.Update(dt)
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:SaveReportLayoutsTable", ex, "", "unEd")
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
            If Not IsNothing(cb) Then cb.Dispose()
            If Not IsNothing(da) Then da.Dispose()
            If Not IsNothing(dt) Then dt.Dispose()
        End Try
    End Sub
#End Region '

#Region "Save column caption table"
    ''' <summary>
    ''' Writes one unEd_ColumnCaption row per column of each non-spatial table in objTables, storing
    ''' the dictionary key as the table name along with the column name and caption. Spatial tables
    ''' are skipped. prim_key is one running counter across all tables, so two tables with 3 and 2
    ''' columns get keys 1-3 and then 4-5.
    ''' </summary>
    Private Sub SaveColumnCaptionTable(ByVal dbCon As OleDbConnection)
        Dim cmd As OleDbCommand = Nothing
        Dim strSQL As String
        Try
            strSQL = "DELETE FROM unEd_ColumnCaption;"
            cmd = New OleDbCommand(strSQL, dbCon)
            cmd.ExecuteNonQuery()
            '
            If objTables.Count = 0 Then Return
            Dim frm As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
            Dim index As Integer = 1
            For Each keyPair As KeyValuePair(Of String, clsFeatureTable) In objTables
                If keyPair.Value.DataSourceType = enumDataSourceType.nonSpatial Then
                    Dim cols As DataColumnCollection = keyPair.Value.DataTable.Columns
                    For i As Integer = 0 To cols.Count - 1
                        strSQL = "INSERT INTO unEd_ColumnCaption (prim_key, table_name, column_name, description) VALUES (" & _
                                 index.ToString & ", ?, ?, ?);"
                        cmd = New OleDbCommand(strSQL, dbCon)
                        ' The dictionary key is used as the table name, not the DataTable's own
                        ' TableName.
                        cmd.Parameters.AddWithValue("@table_name", keyPair.Key)
                        cmd.Parameters.AddWithValue("@column_name", cols(i).ColumnName)
                        cmd.Parameters.AddWithValue("@description", cols(i).Caption)
                        cmd.ExecuteNonQuery()
                        index += 1
                    Next i
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:SaveColumnCaptionTable", ex, "", "unEd")
        Finally
            If Not IsNothing(cmd) Then cmd.Dispose()
            cmd = Nothing
        End Try
    End Sub
#End Region '

#End Region

#Region "Not used"
    ''' <summary>
    ''' Brings the database table named objT.Name in line with objT.DataTable. If the name appears
    ''' in arrCreatedTables, the stored columns are compared with the DataTable's columns, and any
    ''' difference drops the table. A dropped table, or one not in the list, is then created from
    ''' the DataTable, and every row is sent as an insert. Otherwise only the DataTable's pending
    ''' changes are sent. The result is True only when an exception was logged.
    ''' </summary>
    Private Function UpdateGeneralTable(ByVal objT As IFeatureTable, _
                              ByVal arrCreatedTables() As String, ByVal dbCon As OleDbConnection) As Boolean
        ' False means no error. It is set to True only in the Catch.
        UpdateGeneralTable = False
        'update the General datatable
        Dim cmd As OleDbCommand = Nothing
        Dim cb As OleDbCommandBuilder = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim daUpdate As OleDbDataAdapter = Nothing
        Dim dtSchema As DataTable = Nothing

        Dim strSQL As String = String.Empty
        Try
            'Does the table need creating
            With objT
                Dim bMod As Boolean = False
                Dim bCrea As Boolean = True
                ' String.Equals is an ordinal, case-sensitive match, so a name that differs only
                ' in letter case counts as not yet created.
                For i As Integer = 0 To arrCreatedTables.Length - 1
                    If String.Equals(.Name, arrCreatedTables(i)) Then
                        bCrea = False
                        Dim columns As List(Of structColumnInfo) = GetListOfColumns(dbCon, .Name)
                        dtSchema = dbCon.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, _
                                                             New Object() {Nothing, Nothing, .Name})
                        ' A different column count is enough to rebuild the table. Exit For leaves
                        ' the loop over created tables and lands on CheckPrimaryKey.
                        If .DataTable.Columns.Count <> columns.Count Then
                            bMod = True
                            Exit For        ' need to modify the table structure
                        End If
                        ' Every stored column must exist in the DataTable under the same name and
                        ' have the matching .NET type. For example, a VarWChar column of length 50
                        ' against a DataColumn whose MaxLength is still the default -1 fails the
                        ' length test, so the table is dropped.
                        For ia As Integer = 0 To columns.Count - 1
                            If Not .DataTable.Columns.Contains(columns(ia).COLUMN_NAME) Then
                                bMod = True
                                GoTo CheckPrimaryKey
                            End If
                            Select Case columns(ia).DATA_TYPE
                                Case OleDbType.BSTR, OleDbType.Char, OleDbType.WChar, OleDbType.VarChar, _
                                     OleDbType.LongVarChar, OleDbType.VarWChar, OleDbType.LongVarWChar
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.String) Then bMod = True : GoTo CheckPrimaryKey
                                    If .DataTable.Columns(columns(ia).COLUMN_NAME).MaxLength <> columns(ia).CHARACTER_MAXIMUM_LENGTH Then _
                                        bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.BigInt
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Int64) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Integer
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Int32) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.SmallInt
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Int16) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Double
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Double) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Single
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Single) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Boolean
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Boolean) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Date, OleDbType.Filetime, OleDbType.DBDate, OleDbType.DBTimeStamp
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(DateTime) AndAlso _
                                       Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(Date) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.UnsignedTinyInt
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Byte) Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Binary, OleDbType.VarBinary, OleDbType.LongVarBinary
                                    ' A binary column matches either by Byte() type identity or by
                                    ' the type's full name "System.Byte[]".
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Byte()) AndAlso _
                                       Not String.Equals(.DataTable.Columns(columns(ia).COLUMN_NAME).DataType.FullName, "System.Byte[]") Then bMod = True : GoTo CheckPrimaryKey
                                Case OleDbType.Decimal, OleDbType.Numeric, OleDbType.VarNumeric
                                    If Not .DataTable.Columns(columns(ia).COLUMN_NAME).DataType Is GetType(System.Decimal) Then bMod = True : GoTo CheckPrimaryKey
                                ' Any OLE DB type not listed above counts as a mismatch. A created
                                ' table holding such a column is dropped and recreated every time
                                ' it reaches this check.
                                Case Else
                                    bMod = True
                                    GoTo CheckPrimaryKey
                            End Select
                        Next
                        ' Every column matched, so bMod stays False and the remaining names in
                        ' arrCreatedTables are not checked.
                        GoTo CheckPrimaryKey
                        '
                    End If
                Next
CheckPrimaryKey:

                ' Dropping the table discards its stored rows. Only the rows held in the DataTable
                ' are written back below, as inserts.
                If bMod Then
                    strSQL = "DROP TABLE " & .Name
                    cmd = New OleDbCommand(strSQL, dbCon)
                    cmd.ExecuteNonQuery()
                    bCrea = True
                End If

                Dim dtChanges As DataTable = Nothing
                If bCrea Then
                    dtChanges = .DataTable
                    ' The CREATE statement is built from the DataTable's columns and its primary
                    ' key, so the key has to be set before this point to appear in the new table.
                    strSQL = GetSqlStringOfCreateTable(.Name, dtChanges.Columns, dtChanges.PrimaryKey)
                    cmd = New OleDbCommand(strSQL, dbCon)
                    cmd.ExecuteNonQuery()
                    For i As Integer = 0 To dtChanges.Rows.Count - 1
                        ' SetAdded is only allowed on unchanged rows, so modified rows are
                        ' accepted first. Every row that is not deleted then goes in as an insert
                        ' into the freshly created table.
                        If dtChanges.Rows(i).RowState = DataRowState.Modified Then dtChanges.Rows(i).AcceptChanges()
                        If dtChanges.Rows(i).RowState <> DataRowState.Added AndAlso dtChanges.Rows(i).RowState <> DataRowState.Deleted Then dtChanges.Rows(i).SetAdded()
                    Next
                End If

                'Check the primary key
                If .DataTable.PrimaryKey.Length = 0 AndAlso .DataTable.Columns.Contains("OBJECTID") Then
                    ' When the DataTable has no key but has OBJECTID, OBJECTID is made unique and
                    ' auto-incrementing from 1 in steps of 1. The key becomes UNEDID when that
                    ' column exists, otherwise OBJECTID, and that key later drives the WHERE
                    ' clauses. Setting Unique on a column that already holds duplicates throws,
                    ' and the exception is logged with a True result.
                    If Not .DataTable.Columns("OBJECTID").Unique Then .DataTable.Columns("OBJECTID").Unique = True
                    If Not .DataTable.Columns("OBJECTID").AutoIncrement Then
                        .DataTable.Columns("OBJECTID").AutoIncrement = True
                        .DataTable.Columns("OBJECTID").AutoIncrementSeed = 1
                        .DataTable.Columns("OBJECTID").AutoIncrementStep = 1
                    End If
                    If .DataTable.Columns.Contains("UNEDID") Then
                        If Not .DataTable.Columns("UNEDID").Unique Then .DataTable.Columns("UNEDID").Unique = True
                        Dim arPK(0) As DataColumn
                        arPK(0) = .DataTable.Columns("UNEDID")
                        .DataTable.PrimaryKey = arPK
                    Else
                        Dim arPK(0) As DataColumn
                        arPK(0) = .DataTable.Columns("OBJECTID")
                        .DataTable.PrimaryKey = arPK
                    End If
                End If

                'insert data
                If IsNothing(dtChanges) Then dtChanges = .DataTable.GetChanges()
                ' After a rebuild, dtChanges is the whole DataTable. Otherwise it is GetChanges,
                ' which returns Nothing when no row has changed, and then nothing is sent.
                If dtChanges IsNot Nothing AndAlso dtChanges.Rows.Count > 0 Then
                    strSQL = "SELECT * FROM " & .Name
                    da = New OleDb.OleDbDataAdapter(strSQL, dbCon)
                    da.MissingSchemaAction = MissingSchemaAction.Add
                    cb = New OleDb.OleDbCommandBuilder(da)
                    cb.SetAllValues = False
                    da.InsertCommand = cb.GetInsertCommand()
                    ' Only the first key column is passed, so delete and update statements match
                    ' on that one column.
                    If .DataTable.PrimaryKey.Length > 0 Then
                        da.DeleteCommand = CorrectDeleteAndUpdateCommand(cb.GetDeleteCommand(), .DataTable.PrimaryKey(0).ColumnName)
                        da.UpdateCommand = CorrectDeleteAndUpdateCommand(cb.GetUpdateCommand(), .DataTable.PrimaryKey(0).ColumnName)
                    Else
                        da.DeleteCommand = cb.GetDeleteCommand
                        da.UpdateCommand = cb.GetUpdateCommand
                    End If
                    ' A second adapter with no SELECT carries the same three commands and performs
                    ' the actual update.
                    daUpdate = New OleDb.OleDbDataAdapter
                    daUpdate.InsertCommand = da.InsertCommand
                    daUpdate.DeleteCommand = da.DeleteCommand
                    daUpdate.UpdateCommand = da.UpdateCommand
                    ' Output parameters and the first returned row are copied back into each
                    ' updated row.
                    daUpdate.UpdateCommand.UpdatedRowSource = UpdateRowSource.Both
                    ' A failing row gets a RowError and the update goes on with the next row.
                    ' Update then returns only the count of rows that succeeded.
                    daUpdate.ContinueUpdateOnError = True
                    Dim iReturn As Integer = daUpdate.Update(dtChanges)
                    ' When the batch update reports no affected rows, each changed row is replayed
                    ' as a literal SQL statement. The statement is built by putting the parameter
                    ' values into the ? marks in order; null and date values are bound as parameters,
                    ' and a null byte value is written as NULL.
                    If iReturn = 0 AndAlso .DataTable.PrimaryKey.Length > 0 Then
                        For index As Integer = 0 To dtChanges.Rows.Count - 1
                            If dtChanges.Rows(index).RowState = DataRowState.Added Then
                                ' Each row gets a clone, so filling in parameter values does not
                                ' alter the adapter's own commands. Rows in the Unchanged state
                                ' produce no command.
                                cmd = da.InsertCommand.Clone
                            ElseIf dtChanges.Rows(index).RowState = DataRowState.Deleted Then
                                cmd = da.DeleteCommand.Clone
                            ElseIf dtChanges.Rows(index).RowState = DataRowState.Modified Then
                                cmd = da.UpdateCommand.Clone
                            Else
                                cmd = Nothing
                            End If
                            If Not IsNothing(cmd) Then
                                strSQL = cmd.CommandText
                                Dim iPos As Integer = 0
                                Dim lstParams As New List(Of OleDbParameter)
                                For ip As Integer = 0 To cmd.Parameters.Count - 1
                                    ' Values are read by source column and row version. Key
                                    ' parameters use the Original version, which is also the only
                                    ' version a deleted row still has.
                                    cmd.Parameters.Item(ip).Value = dtChanges.Rows(index).Item(cmd.Parameters.Item(ip).SourceColumn, cmd.Parameters.Item(ip).SourceVersion)
                                    ' iReturn is reused here as the position of the next unfilled
                                    ' ? mark. The search starts after the last filled mark, so the
                                    ' marks are filled left to right.
                                    iReturn = strSQL.IndexOf("?", iPos)
                                    Dim iTail As Integer = strSQL.Length - iReturn - 1
                                    Select Case cmd.Parameters(ip).OleDbType
                                        Case OleDb.OleDbType.BSTR, OleDb.OleDbType.Char, OleDb.OleDbType.WChar, _
                                             OleDb.OleDbType.VarChar, OleDb.OleDbType.LongVarChar, OleDb.OleDbType.VarWChar, OleDb.OleDbType.LongVarWChar
                                            ' A string is quoted with any single quotes doubled,
                                            ' so O'Hara is written as 'O''Hara'.
                                            strSQL = strSQL.Substring(0, iReturn) & "'" & Convert.ToString(cmd.Parameters.Item(ip).Value).Replace("'", "''") & "'" & strSQL.Substring(iReturn + 1)
                                        Case OleDb.OleDbType.Binary, OleDb.OleDbType.VarBinary, OleDb.OleDbType.LongVarBinary
                                            ' Bytes become a hex literal: {&H1A, &H2B} gives
                                            ' "1A-2B" from BitConverter and "0x1A2B" once the
                                            ' dashes are removed. A null becomes NULL.
                                            strSQL = strSQL.Substring(0, iReturn) & If(IsDBNull(cmd.Parameters.Item(ip).Value), "NULL", "0x" & BitConverter.ToString(CType(cmd.Parameters.Item(ip).Value, Byte())).Replace("-", "")) & strSQL.Substring(iReturn + 1)
                                        Case Else
                                            ' Null and date values keep their ? mark and are passed
                                            ' as parameters of the statement. Other values are
                                            ' written in the invariant culture, so 1.5 keeps its
                                            ' decimal point under a decimal-comma culture.
                                            If IsDBNull(cmd.Parameters.Item(ip).Value) OrElse TypeOf cmd.Parameters.Item(ip).Value Is Date Then
                                                Dim prm As New OleDbParameter("p" & (lstParams.Count + 1).ToString, cmd.Parameters.Item(ip).OleDbType)
                                                prm.Value = cmd.Parameters.Item(ip).Value
                                                lstParams.Add(prm)
                                            Else
                                                strSQL = strSQL.Substring(0, iReturn) & Convert.ToString(cmd.Parameters.Item(ip).Value, Globalization.CultureInfo.InvariantCulture) & strSQL.Substring(iReturn + 1)
                                            End If
                                    End Select
                                    ' In "a = ? AND b = ?", the first ? is at 4 and iTail is 10.
                                    ' Replacing it with 'xy' makes the text 18 long, so iPos is 8,
                                    ' just past the closing quote. A ? inside an inserted value is
                                    ' therefore never taken for a mark.
                                    iPos = strSQL.Length - iTail
                                Next ip
                                ' The built statement runs once for this row, with only the
                                ' parameters collected for the null and date values.
                                cmd = New OleDbCommand(strSQL, dbCon)
                                cmd.Parameters.AddRange(lstParams.ToArray())
                                cmd.ExecuteNonQuery()
                            End If
                        Next
                    End If
                    ' Every row is marked Unchanged and deleted rows are removed, so the next
                    ' call's GetChanges returns only later edits.
                    .DataTable.AcceptChanges()
                End If
                '
            End With
        Catch ex As Exception
            ' The last SQL text built is logged with the error, which shows the statement that was
            ' being prepared.
            GlobalWriteError("unEdDataADO:UpdateGeneralTable", ex, strSQL & " ", "unEd")
            UpdateGeneralTable = True
        Finally
            If Not IsNothing(dtSchema) Then dtSchema.Dispose()
            If Not IsNothing(cmd) Then cmd.Dispose()
            If Not IsNothing(cb) Then cb.Dispose()
            If Not IsNothing(da) Then da.Dispose()
            If Not IsNothing(daUpdate) Then daUpdate.Dispose()
        End Try
    End Function
#End Region '

    ''' <summary>
    ''' Rewrites a builder-generated delete or update command so its WHERE clause compares only the
    ''' given key columns, each bound to the row's Original value. For example, with key id, the
    ''' update text becomes "... SET a = ?, b = ? WHERE id = ?", which has 3 marks. One key copy is
    ''' kept, so parameters 0 and 1 (a and b) stay, the old WHERE parameters are removed, and the id
    ''' copy is appended as p3. A row whose key was edited is still found by its stored value.
    ''' </summary>
    Private Function CorrectDeleteAndUpdateCommand(ByVal cmd As OleDb.OleDbCommand, _
                                               ByVal ParamArray primary_key_name As String()) As OleDb.OleDbCommand
        Try
            'correct the delete and update commands
            Dim strSQL As String = cmd.CommandText
            ' The search is case-sensitive and finds the first "WHERE". If none is found,
            ' Substring throws before CommandText is assigned, so the error is logged and the
            ' command comes back unchanged.
            Dim iRetunr As Integer = strSQL.IndexOf("WHERE")
            For i As Integer = 0 To primary_key_name.Length - 1
                If i = 0 Then
                    strSQL = strSQL.Substring(0, iRetunr) & "WHERE " & primary_key_name(i) & " = ?"
                Else
                    strSQL = strSQL & "AND " & primary_key_name(i) & " = ?"
                End If
            Next
            cmd.CommandText = strSQL
            '
            Dim arr() As Char = strSQL.ToCharArray
            ' After this count, iRetunr holds the number of ? marks in the new text, that is, the
            ' SET marks plus one per key column.
            iRetunr = 0
            For i As Integer = 0 To arr.Length - 1
                If CStr(arr(i)) = "?" Then
                    iRetunr += 1
                End If
            Next
            '
            Dim col As List(Of OleDb.OleDbParameter)
            col = Nothing
            For i As Integer = 0 To primary_key_name.Length - 1
                For ip As Integer = 0 To cmd.Parameters.Count - 1
                    If String.Equals(cmd.Parameters.Item(ip).SourceColumn, primary_key_name(i)) Then
                        If IsNothing(col) Then col = New List(Of OleDb.OleDbParameter)
                        col.Add(GetCopyOfOleDbParameter("p_" & i.ToString & "_primary_key", cmd.Parameters.Item(ip)))
                        Exit For
                    End If
                Next
            Next
            If Not IsNothing(col) Then
                ' Subtracting the key copies leaves the number of SET parameters. That is 0 for a
                ' delete, so every original parameter is removed.
                iRetunr -= col.Count
            Else
                iRetunr -= 1
            End If
            For i As Integer = cmd.Parameters.Count - 1 To iRetunr Step -1
                cmd.Parameters.RemoveAt(i)
            Next
            If Not IsNothing(col) Then
                For i As Integer = 0 To primary_key_name.Length - 1
                    ' Names continue the sequence p1, p2, and so on after the parameters that
                    ' remain. The Original version makes the WHERE clause use the value the row
                    ' had when it was loaded.
                    col(i).ParameterName = "p" & (cmd.Parameters.Count + 1).ToString
                    col(i).SourceVersion = DataRowVersion.Original
                    cmd.Parameters.Add(col(i))
                Next
            End If
            '
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:CorrectDeleteAndUpdateCommand", ex, "", "unEd")
        End Try
        '
        Return cmd
    End Function

    ''' <summary>
    ''' A new parameter bound like the source one: same column, type and row version.
    ''' </summary>
    Private Function GetCopyOfOleDbParameter(ByVal param_name As String, ByVal src_param As OleDbParameter) As OleDbParameter
        Dim ret_parameter As New OleDbParameter(param_name, src_param.Value)
        With src_param
            ret_parameter.DbType = .DbType
            ret_parameter.Direction = .Direction
            ret_parameter.IsNullable = .IsNullable
            ' DbType and OleDbType are linked properties, and OleDbType is assigned after DbType
            ' so the exact provider type of the source is the one kept.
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


#End Region

End Module
