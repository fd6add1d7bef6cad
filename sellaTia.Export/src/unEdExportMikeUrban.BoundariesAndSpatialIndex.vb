' Copies data from the unEd model into an OLE DB geodatabase. It writes point-inflow boundary
' groups and items into msm_BBoundary and msm_BItem, refreshes layer extents in GDB_GeomColumns,
' rewrites coded-value domain definitions in GDB_Items, and inserts or updates rows in msm_HParA
' and msm_PasReg. Each table writer loads the whole target table through GetDataTableAdapter,
' finds rows by key with DataTable.Select, edits rows in place or appends new ones, and then sends
' all changes back in one adapter Update. New OBJECTIDs are the in-memory MAX plus one, so rows
' added earlier in the same pass are counted. Grid-index helpers fill spatial index cells from a
' grid size read from GDB_GeomColumns, and most errors are logged through GlobalWriteError and
' then swallowed.
Imports sellaTia
Imports sellaTia.Common
Imports System.Data
Imports System.Data.OleDb
Imports sellaTia.TypeLib

Imports System.Text

Partial Module unEdExportMikeUrban
    'Exp. synchronizace

    'Urdovat ms CFGUEnvItem na zaklade odpovidajicich parametru kmene unEd


#Region "functions - update values in geodatabase tables"

    'Aktualizace dat v tabulkach msm_BBoundary a msm_BItem pro uzlove vtoky.
    Private Sub SavePointInflowToBoundary(ByVal dbCon As OleDbConnection)
        Try
            ' Only enabled features of subtype 2 are exported as point inflows; when there are
            ' none, both tables are left untouched and nothing is loaded.
            Dim sfs_uzlovy_vtok As List(Of IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures("ENABLED=True and SUB_TYPE=2")
            If sfs_uzlovy_vtok Is Nothing OrElse sfs_uzlovy_vtok.Count < 1 Then
                Exit Sub
            End If

            Dim sDTBoundary As DataTable = Nothing
            Dim sDAdapBoundary As OleDbDataAdapter = Nothing
            ' Both target tables are loaded whole, so the MAX(OBJECTID) lookups in the insert
            ' helpers see every existing row plus the rows added during this loop.
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_BBoundary order by OBJECTID", sDTBoundary, sDAdapBoundary)

            Dim sDTBItem As DataTable = Nothing
            Dim sDAdapBItem As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_BItem order by OBJECTID", sDTBItem, sDAdapBItem)

            Dim sDRsBoundary() As DataRow

            ' The progress value is a percentage of features processed, e.g. with 8 features at
            ' i=3 it is CInt(300/8)=CInt(37.5)=38. It is reported only when it changes and peaks
            ' below 100 inside the loop.
            Dim int_last As Integer = sfs_uzlovy_vtok.Count - 1
            Dim int_proc As Integer = 0
            unEdService.ProgressValue(int_proc)

            For i As Integer = 0 To int_last
                If int_proc <> CInt((100 * i) / (int_last + 1)) Then
                    int_proc = CInt((100 * i) / (int_last + 1))
                    unEdService.ProgressValue(int_proc)
                End If

                Dim my_uzlovy_vtok As IFeature = Nothing
                Dim my_node As IFeature = Nothing
                my_uzlovy_vtok = CType(sfs_uzlovy_vtok.Item(i), IFeature)

                ' Inflows without a connected node, or with an invalid connection, are skipped and
                ' get no boundary rows.
                If my_uzlovy_vtok.ToConnection IsNot Nothing Then
                    If my_uzlovy_vtok.ToConnection.IsValid = True Then
                        my_node = CType(my_uzlovy_vtok.ToConnection, IFeature)

                        ' A group row is matched on both the inflow's id and its node's id. When
                        ' several rows match, only the first is updated; when none match, a new
                        ' group and item are created.
                        sDRsBoundary = sDTBoundary.Select(String.Format("MUID='{0}' and NodeID='{1}'", my_uzlovy_vtok.sellaTiaID, my_node.sellaTiaID))

                        If sDRsBoundary.Length < 1 Then
                            'add new record into msm_BBoundary a msm_BItem
                            InsertNewPointInflow(my_uzlovy_vtok, sDTBoundary, sDTBItem)

                        Else
                            'update record in msm_BBoundary a msm_BItem
                            UpdatePointInflow(my_uzlovy_vtok, sDRsBoundary(0), sDTBItem)
                        End If
                    Else
                        Continue For
                    End If
                Else
                    Continue For
                End If
            Next

            ' Writing happens once, after the loop, so every insert and edit goes in one batch. If
            ' an exception escapes the loop, the Catch skips both Update calls and nothing is
            ' written.
            sDAdapBoundary.Update(sDTBoundary)
            sDAdapBItem.Update(sDTBItem)

            sDTBoundary.Dispose()
            sDTBoundary = Nothing
            sDAdapBoundary.Dispose()
            sDAdapBoundary = Nothing

            sDTBItem.Dispose()
            sDTBItem = Nothing
            sDAdapBItem.Dispose()
            sDAdapBItem = Nothing

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:SavePointInflowToBoundary", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new msm_BBoundary group row for one inflow and fills its fixed columns and its
    ''' msm_BItem item through UpdatePointInflow. The row is added to the table only at the end.
    ''' </summary>
    Private Sub InsertNewPointInflow(ByVal uzlovy_vtok As IFeature, ByRef sDTBoundary As DataTable, ByRef sDTBItem As DataTable)
        Try
            'add new point inflow boundary group
            Dim lIndex As Integer = 1
            Dim item_row As DataRow = Nothing
            item_row = sDTBoundary.NewRow()

            If sDTBoundary.Rows.Count > 0 Then
                ' The new id is one more than the largest existing OBJECTID, e.g. existing ids 1,
                ' 2, 7 give 8. NewRow does not yet place the row in the table, so it is not
                ' counted here.
                lIndex = CInt(sDTBoundary.Compute("MAX(OBJECTID)", "")) + 1
            End If
            item_row.Item("OBJECTID") = lIndex
            item_row.Item("MUID") = uzlovy_vtok.sellaTiaID
            ' NodeID is taken from the connected feature's FeatureID. The lookup in
            ' SavePointInflowToBoundary matches on the node's sellaTiaID.
            item_row.Item("NodeID") = uzlovy_vtok.ToConnection.FeatureID

            'update other columns
            UpdatePointInflow(uzlovy_vtok, item_row, sDTBItem)

            sDTBoundary.Rows.Add(item_row)
        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:InsertNewPointInflow", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the fixed boundary-group codes on a group row, whether new or existing, and then
    ''' creates or refreshes the single item row that belongs to the group.
    ''' </summary>
    Private Sub UpdatePointInflow(ByVal uzlovy_vtok As IFeature, ByRef row As DataRow, ByRef sDTBItem As DataTable)
        Try
            row.Item("ApplyBoundaryNo") = 1
            row.Item("GroupNo") = 2
            row.Item("TypeNo") = 5 'point inflow
            row.Item("ConnectionTypeNo") = 3 '0- individual (connected in the link): 3-global
            row.Item("SourceLocationNo") = 0 '0 - From the Hydraulic model
            row.Item("IndividualConnectionNo") = 1 '1-Global connection
            row.Item("NodeLoadTypeNo") = 1 ' 0-local; 1-Global
            row.Item("CatchLoadNo") = 0 '0 - From the Hydraulic model
            row.Item("OpenBoundaryNo") = 0
            row.Item("DistributeNo") = 0
            row.Item("Kmix") = 0.5
            row.Item("LoadCategoryNo") = 1
            row.Item("GridTypeNo") = 1


            ' Items are linked to their group through BoundaryID equal to the group's MUID. Only
            ' the first matching item is refreshed.
            Dim strBoundaryID As String = row.Item("MUID").ToString
            Dim str_row() As DataRow = sDTBItem.Select(String.Format("BoundaryID='{0}'", strBoundaryID))
            If str_row.Length < 1 Then
                'add item row
                InsertNewPointInflowBItem(uzlovy_vtok, strBoundaryID, sDTBItem)
            Else
                UpdatePointInflowBItem(uzlovy_vtok, str_row(0))
            End If


        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdatePointInflow", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates an msm_BItem row for a group, gives it an id, a name and an optional description,
    ''' and fills the flow settings through UpdatePointInflowBItem before adding it.
    ''' </summary>
    Private Sub InsertNewPointInflowBItem(ByVal uzlovy_vtok As IFeature, ByVal boundary_name As String, ByRef sDTBItem As DataTable)
        Try
            'add new point inflow boundary item
            Dim lIndex As Integer = 1
            Dim item_row As DataRow = Nothing
            item_row = sDTBItem.NewRow()

            If sDTBItem.Rows.Count > 0 Then
                ' The id is the table-wide MAX(OBJECTID)+1, counting items added earlier in the
                ' same export.
                lIndex = CInt(sDTBItem.Compute("MAX(OBJECTID)", "")) + 1
            End If
            item_row.Item("OBJECTID") = lIndex

            ' When the inflow has a nazev value, the item name combines the inflow id and the new
            ' OBJECTID, e.g. id V1 and index 5 give V1_5. Otherwise the name is Item_ followed by
            ' the index.
            If uzlovy_vtok.DataRow("nazev").GetType IsNot GetType(System.DBNull) Then
                item_row.Item("MUID") = String.Format("{0}_{1}", uzlovy_vtok.sellaTiaID, lIndex)
            Else
                item_row.Item("MUID") = String.Format("Item_{0}", lIndex)
            End If

            ' The description is copied only when poznamka is not null; otherwise the column keeps
            ' its default.
            If uzlovy_vtok.DataRow("poznamka").GetType IsNot GetType(System.DBNull) Then
                item_row.Item("Description") = uzlovy_vtok.DataRow("poznamka")
            End If

            item_row.Item("BoundaryID") = boundary_name

            'udate other columns
            '-------------------
            UpdatePointInflowBItem(uzlovy_vtok, item_row)
            sDTBItem.Rows.Add(item_row)

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:InsertNewPointInflowBItem", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets an item's flow definition: a constant discharge when q_konst is set, a stored time
    ''' series when only c_ts_nazev is set, and otherwise a constant of 0.
    ''' </summary>
    Private Sub UpdatePointInflowBItem(ByVal uzlovy_vtok As IFeature, ByRef row As DataRow)
        Try
            ' All flow columns are first reset to constant-flow defaults. Switching an existing
            ' item from a time series back to a constant therefore clears the old series columns.
            row.Item("BoundaryType") = 5 'Point Inflow
            row.Item("TypeNo") = 1 'lateral
            row.Item("LoadTypeNo") = 3 'DFS0 file
            row.Item("VariationNo") = 1 'Constant flow
            row.Item("ConstantValue") = 0
            row.Item("BridgeTypeNo") = DBNull.Value
            row.Item("TSConnection") = DBNull.Value
            row.Item("DataTypeName") = DBNull.Value
            row.Item("TimeseriesName") = DBNull.Value

            ' q_konst takes precedence: when both q_konst and c_ts_nazev are filled, the time
            ' series is ignored.
            If uzlovy_vtok.DataRow("q_konst").GetType IsNot GetType(System.DBNull) Then
                'constant flow
                row.Item("ConstantValue") = uzlovy_vtok.DataRow("q_konst")
            ElseIf uzlovy_vtok.DataRow("c_ts_nazev").GetType IsNot GetType(System.DBNull) Then
                'stored manual narrow timeseries
                row.Item("VariationNo") = 3
                row.Item("ConstantValue") = DBNull.Value
                row.Item("BridgeTypeNo") = 2 'unEd internal database

                ' The connection file name is the series name with a fixed extension appended, and
                ' the series name is also stored as TimeseriesName.
                row.Item("TSConnection") = String.Format("{0}.dsf0", CStr(uzlovy_vtok.DataRow("c_ts_nazev")))
                row.Item("DataTypeName") = "Discharge"
                row.Item("TimeseriesName") = uzlovy_vtok.DataRow("c_ts_nazev")
            End If

            ' These remaining columns are set the same way for both flow variants.
            row.Item("Fraction") = 1
            row.Item("StartUpNo") = 0
            row.Item("StartUpTime") = 60
            row.Item("WholeFileNo") = 1
            row.Item("ValidityIntervalNo") = 0
            row.Item("ValidityBegin") = CDate("#1.1.1900#")
            row.Item("ValidityEnd") = CDate("#1.1.2100#")

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdatePointInflowBItem", ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Returns the spatial index grid size that GDB_GeomColumns records for a table, and returns
    ''' 1000 when no row is found or the query fails.
    ''' </summary>
    Private Function GetSpatialIndexGridSize(ByVal dbCon As OleDbConnection, ByVal strTableName As String) As Double
        Dim dblGridSize As Double = 1000

        Try
            Dim sDataAdapter As New OleDbDataAdapter

            Dim objGrid As Object = Nothing
            sDataAdapter.SelectCommand = dbCon.CreateCommand
            ' OLE DB commands bind ? placeholders by position, so the parameter name passed to
            ' AddWithValue has no effect on matching.
            sDataAdapter.SelectCommand.CommandText = "SELECT IdxGridSize FROM GDB_GeomColumns WHERE TableName=?"
            sDataAdapter.SelectCommand.Parameters.AddWithValue("TableName", strTableName)
            objGrid = sDataAdapter.SelectCommand.ExecuteScalar
            ' ExecuteScalar returns Nothing when no row matches, which keeps the default. A DBNull
            ' value makes CDbl throw, and the Catch then leaves the default of 1000.
            If objGrid IsNot Nothing Then
                dblGridSize = CDbl(objGrid)
            End If

            sDataAdapter.Dispose()

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:GetSpatialIndexGridSize", ex, "")
        End Try
        Return dblGridSize
    End Function

#Region "funkce pro prevedeni typovych tabulek na PNET format"
    ''' <summary>
    ''' A point's index box has the same min and max cell, both taken from its first vertex, so the
    ''' geometry needs at least one vertex.
    ''' </summary>
    Private Sub UpdatePointObjectShapeIndexTable(ByVal point_object As IFeature, ByVal idxGridSize As Double, ByRef row As DataRow)
        row.Item("MinGX") = GetGridIndexForMikeUrban(point_object.GraphicObject.Vertexes(0).X, idxGridSize)
        row.Item("MinGY") = GetGridIndexForMikeUrban(point_object.GraphicObject.Vertexes(0).Y, idxGridSize)
        row.Item("MaxGX") = GetGridIndexForMikeUrban(point_object.GraphicObject.Vertexes(0).X, idxGridSize)
        row.Item("MaxGY") = GetGridIndexForMikeUrban(point_object.GraphicObject.Vertexes(0).Y, idxGridSize)
    End Sub

    ''' <summary>
    ''' A line's index box covers the grid cells of the lower-left and upper-right corners of its
    ''' extent.
    ''' </summary>
    Private Sub UpdateLineObjectShapeIndexTable(ByVal line_object As IFeature, ByVal idxGridSize As Double, ByRef row As DataRow)
        row.Item("MinGX") = GetGridIndexForMikeUrban(line_object.GraphicObject.Extends.Xmin, idxGridSize)
        row.Item("MinGY") = GetGridIndexForMikeUrban(line_object.GraphicObject.Extends.Ymin, idxGridSize)
        row.Item("MaxGX") = GetGridIndexForMikeUrban(line_object.GraphicObject.Extends.Xmax, idxGridSize)
        row.Item("MaxGY") = GetGridIndexForMikeUrban(line_object.GraphicObject.Extends.Ymax, idxGridSize)
    End Sub

    ''' <summary>
    ''' Same as the feature overload, for callers that hold only the graphic object, such as a
    ''' geometry built separately from a feature.
    ''' </summary>
    Private Sub UpdateLineObjectShapeIndexTable(ByVal line_graphic_object As IGraphicObject, ByVal idxGridSize As Double, ByRef row As DataRow)
        row.Item("MinGX") = GetGridIndexForMikeUrban(line_graphic_object.Extends.Xmin, idxGridSize)
        row.Item("MinGY") = GetGridIndexForMikeUrban(line_graphic_object.Extends.Ymin, idxGridSize)
        row.Item("MaxGX") = GetGridIndexForMikeUrban(line_graphic_object.Extends.Xmax, idxGridSize)
        row.Item("MaxGY") = GetGridIndexForMikeUrban(line_graphic_object.Extends.Ymax, idxGridSize)
    End Sub
#End Region

#End Region

#Region "functions - update table values"
    ''' <summary>
    ''' Writes the current extent of each exported layer into GDB_GeomColumns. One command object is
    ''' reused by swapping its CommandText, and each update runs in its own Try so a failing table
    ''' does not stop the rest.
    ''' </summary>
    Private Sub UpdateFeatureTablesExtends(ByVal dbCon As OleDbConnection)
        Try
            Dim strSQL_format As String = "update GDB_GeomColumns set ExtentLeft={0}, ExtentBottom={1}, ExtentRight={2}, ExtentTop={3} where TableName='{4}'"

            Dim sDataAdapter As New OleDbDataAdapter
            sDataAdapter.UpdateCommand = dbCon.CreateCommand

            ' A layer's extent is written only when its synchronization flag is set and the unEd
            ' table has at least one feature.
            If ExpSynch_CatchmentTopo = True Then
                If unEdService.Table("povodi").Features.Count > 0 Then
                    'povodi
                    With unEdService.Table("povodi").Extends
                        ' Coordinates are formatted through GetSQLFormOfNumber before being placed
                        ' into the SQL text.
                        sDataAdapter.UpdateCommand.CommandText = String.Format(strSQL_format, GetSQLFormOfNumber(.Xmin), GetSQLFormOfNumber(.Ymin), GetSQLFormOfNumber(.Xmax), GetSQLFormOfNumber(.Ymax), "ms_Catchment")
                    End With

                    Try
                        sDataAdapter.UpdateCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' report an error
                        GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends: povodi", ex, "")
                    End Try

                    'pripojeni povodi na kmen
                    With unEdService.Table("povodi").Extends
                        ' The catchment connection links are given the same extent as the
                        ' catchments themselves.
                        sDataAdapter.UpdateCommand.CommandText = String.Format(strSQL_format, GetSQLFormOfNumber(.Xmin), GetSQLFormOfNumber(.Ymin), GetSQLFormOfNumber(.Xmax), GetSQLFormOfNumber(.Ymax), "msm_CatchConLink")
                    End With

                    Try
                        sDataAdapter.UpdateCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' report an error
                        GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends: povodi", ex, "")
                    End Try

                End If
            End If

            ' Links use the extent of the k_usek table.
            If ExpSynch_LinkTopo = True Then
                If unEdService.Table("k_usek").Features.Count > 0 Then
                    'kmeny
                    With unEdService.Table("k_usek").Extends
                        sDataAdapter.UpdateCommand.CommandText = String.Format(strSQL_format, GetSQLFormOfNumber(.Xmin), GetSQLFormOfNumber(.Ymin), GetSQLFormOfNumber(.Xmax), GetSQLFormOfNumber(.Ymax), "msm_Link")
                    End With

                    Try
                        sDataAdapter.UpdateCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' report an error
                        GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends: k_usek", ex, "")
                    End Try
                End If
            End If

            ' Nodes use the extent of the k_uzel table.
            If ExpSynch_NodeTopo Then
                If unEdService.Table("k_uzel").Features.Count > 0 Then
                    'uzly
                    With unEdService.Table("k_uzel").Extends
                        sDataAdapter.UpdateCommand.CommandText = String.Format(strSQL_format, GetSQLFormOfNumber(.Xmin), GetSQLFormOfNumber(.Ymin), GetSQLFormOfNumber(.Xmax), GetSQLFormOfNumber(.Ymax), "msm_Node")
                    End With

                    Try
                        sDataAdapter.UpdateCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' report an error
                        GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends: k_uzel", ex, "")
                    End Try
                End If
            End If

            'uzlove vtoky
            If ExpSynch_PointInflowTopo Then
                If unEdService.Table("uzlovy_vtok").Features.Count > 0 Then
                    'uzlove vtoky
                    With unEdService.Table("uzlovy_vtok").Extends
                        sDataAdapter.UpdateCommand.CommandText = String.Format(strSQL_format, GetSQLFormOfNumber(.Xmin), GetSQLFormOfNumber(.Ymin), GetSQLFormOfNumber(.Xmax), GetSQLFormOfNumber(.Ymax), "msm_Node")
                    End With

                    Try
                        sDataAdapter.UpdateCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' report an error
                        GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends: uzlovy_vtok", ex, "")
                    End Try
                End If
            End If

            sDataAdapter.Dispose()
            sDataAdapter = Nothing

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdateFeatureTablesExtends", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads m_CFGUEnvItem and sets boolIsManningM to True when the cs_Manning item's Unit is
    ''' Manning. The flag is never set back to False here, and because there is no Try, exceptions
    ''' reach the caller.
    ''' </summary>
    Private Sub CheckEnvironmentalVariablesConfig(ByVal dbCon As OleDbConnection)
        Dim sDT As DataTable = Nothing
        Dim sDAdapt As OleDbDataAdapter = Nothing
        GetDataTableAdapter(dbCon, "SELECT * FROM m_CFGUEnvItem", sDT, sDAdapt)

        Dim sDRs() As DataRow = sDT.Select("Item='cs_Manning'")
        If sDRs.Length > 0 Then
            If CStr(sDRs(0).Item("Unit")) = "Manning" Then
                'jedna se o parametr Manninga
                'pravis podle jednotek ulozenych v msCFGUEnvItem 'Manning-M' nebo 'Strickler-Ks'
                'nemele by se oba 2 paramtery editovat v kmeni unEd
                boolIsManningM = True
            End If
        End If

        sDT.Dispose()
        sDT = Nothing
        sDAdapt.Dispose()
        sDAdapt = Nothing
    End Sub

    ''' <summary>
    ''' Loads GDB_Items once, rewrites the domain definitions of msCStatus and msCLoadType when unEd
    ''' holds those tables, and saves all changes with a single Update.
    ''' </summary>
    Private Sub UpdateDomainTables(ByVal dbCon As OleDbConnection)
        Try
            Dim sDTItems As DataTable = Nothing
            Dim sDAdaptItems As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM GDB_Items", sDTItems, sDAdaptItems)

            If unEdService.Tables.ContainsKey("msCStatus") Then UpdateDomainTable(sDTItems, "msCStatus")
            If unEdService.Tables.ContainsKey("msCLoadType") Then UpdateDomainTable(sDTItems, "msCLoadType")

            Try
                sDAdaptItems.Update(sDTItems)
                ' AcceptChanges after a successful Update marks the rows unchanged. A failed
                ' Update is only logged.
                sDTItems.AcceptChanges()
            Catch ex As Exception
                ' report an error
                GlobalWriteError("unEdExportMikeUrban:UpdateDomainTables", ex, "")
            End Try

            sDTItems.Dispose()
            sDTItems = Nothing
            sDAdaptItems.Dispose()
            sDAdaptItems = Nothing
        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdateDomainTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the coded-value list inside a domain's definition text with one entry per row of
    ''' the unEd table of the same name. It keeps everything before the first existing entry and
    ''' everything from the closing CodedValues tag onward.
    ''' </summary>
    Private Sub UpdateDomainTable(ByRef sDT_gdb_items As DataTable, ByVal strDomainTableName As String)
        Try
            ' An empty unEd domain table leaves the stored definition unchanged, so a domain is
            ' never emptied.
            If unEdService.Tables(strDomainTableName).RowCount > 0 Then
                Dim rws_cstatus() As DataRow = sDT_gdb_items.Select(String.Format("name='{0}'", strDomainTableName))
                If rws_cstatus.Length > 0 AndAlso (Not TypeOf rws_cstatus(0).Item("definition") Is System.DBNull) Then
                    Dim strDef As String = CStr(rws_cstatus(0).Item("definition"))
                    Dim nPos0 As Integer = strDef.IndexOf("<CodedValue ")
                    Dim nPos1 As Integer = strDef.IndexOf("</CodedValues>")
                    ' Both markers must be found past position 0. A definition with no existing
                    ' entry, where IndexOf returns -1, is left unchanged.
                    If nPos0 > 0 AndAlso nPos1 > 0 Then

                        ' Each unEd row supplies the Name from code_name and the Code from
                        ' code_value, typed as a short.
                        Dim strCV As String = "<CodedValue xsi:type='typens:CodedValue'><Name>{0}</Name><Code xsi:type='xs:short'>{1}</Code></CodedValue>"
                        Dim strBuilder As New StringBuilder
                        Dim sDT_cstatus As DataTable = unEdService.Tables(strDomainTableName).DataTable
                        For i As Integer = 0 To sDT_cstatus.Rows.Count - 1
                            strBuilder.Append(String.Format(strCV, sDT_cstatus.Rows(i).Item("code_name"), sDT_cstatus.Rows(i).Item("code_value")))
                        Next
                        ' The prefix is inserted after the entries are built, giving prefix, new
                        ' entries, then the original closing part, e.g. two unEd rows produce
                        ' exactly two entries whatever was there before.
                        strBuilder.Insert(0, strDef.Substring(0, nPos0))
                        strBuilder.Append(strDef.Substring(nPos1))
                        rws_cstatus(0).Item("definition") = strBuilder.ToString
                    End If
                End If
            End If

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdateDomainTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts or updates msm_HParA rows keyed by MUID, copying six hydrological parameters from
    ''' the unEd table of the same name. Nothing is done when that table is missing or empty.
    ''' </summary>
    Private Sub UpdateTable_msm_HParA(ByVal dbCon As OleDbConnection)
        Try
            If unEdService.Tables.ContainsKey("msm_HParA") AndAlso unEdService.Tables("msm_HParA").RowCount > 0 Then
                Dim sDT_HParA As DataTable = unEdService.Tables("msm_HParA").DataTable
                Dim sDTExp_HParA As DataTable = Nothing
                Dim sDaExp_HParA As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_HParA order by OBJECTID", sDTExp_HParA, sDaExp_HParA)

                Dim sDRsExp As DataRow() = Nothing
                For i As Integer = 0 To sDT_HParA.Rows.Count - 1
                    ' Only the first row with the same MUID is updated. Other duplicates in the
                    ' target stay as they are.
                    sDRsExp = sDTExp_HParA.Select(String.Format("MUID='{0}'", sDT_HParA.Rows.Item(i).Item("MUID")))
                    If sDRsExp.Length > 0 Then
                        sDRsExp(0).Item("RedFactor") = sDT_HParA.Rows.Item(i).Item("RedFactor")
                        sDRsExp(0).Item("InitLoss") = sDT_HParA.Rows.Item(i).Item("InitLoss")
                        sDRsExp(0).Item("ConcTime") = sDT_HParA.Rows.Item(i).Item("ConcTime")
                        sDRsExp(0).Item("TAMethodNo") = sDT_HParA.Rows.Item(i).Item("TAMethodNo")
                        sDRsExp(0).Item("TACurveID") = sDT_HParA.Rows.Item(i).Item("TACurveID")
                        sDRsExp(0).Item("TACoeff") = sDT_HParA.Rows.Item(i).Item("TACoeff")
                    Else
                        Dim sDRExp As DataRow = sDTExp_HParA.NewRow()
                        If sDTExp_HParA.Rows.Count < 1 Then
                            sDRExp.Item("OBJECTID") = 1
                        Else
                            ' New rows are added inside the loop, so ids keep counting up, e.g. a
                            ' highest id of 12 gives 13 to the first new row and 14 to the next.
                            sDRExp.Item("OBJECTID") = CInt(sDTExp_HParA.Compute("MAX(OBJECTID)", "")) + 1
                        End If
                        sDRExp.Item("MUID") = sDT_HParA.Rows.Item(i).Item("MUID")
                        sDRExp.Item("RedFactor") = sDT_HParA.Rows.Item(i).Item("RedFactor")
                        sDRExp.Item("InitLoss") = sDT_HParA.Rows.Item(i).Item("InitLoss")
                        sDRExp.Item("ConcTime") = sDT_HParA.Rows.Item(i).Item("ConcTime")
                        sDRExp.Item("TAMethodNo") = sDT_HParA.Rows.Item(i).Item("TAMethodNo")
                        sDRExp.Item("TACurveID") = sDT_HParA.Rows.Item(i).Item("TACurveID")
                        sDRExp.Item("TACoeff") = sDT_HParA.Rows.Item(i).Item("TACoeff")
                        sDTExp_HParA.Rows.Add(sDRExp)
                    End If
                Next

                Try
                    ' All inserts and edits are sent in one Update. On failure the error is logged
                    ' and the changes are not accepted.
                    sDaExp_HParA.Update(sDTExp_HParA)
                    sDTExp_HParA.AcceptChanges()
                Catch ex As Exception
                    ' report an error
                    GlobalWriteError("unEdExportMikeUrban:UpdateTable_msm_HParA", ex, "")
                End Try

                sDTExp_HParA.Dispose()
                sDTExp_HParA = Nothing
                sDaExp_HParA.Dispose()
                sDaExp_HParA = Nothing
            End If

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdateTable_msm_HParA", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Inserts or updates msm_PasReg rows keyed by LinkID from the unEd table of the same name.
    ''' TypeNo is recoded on the way, and rows without a LinkID are skipped.
    ''' </summary>
    Private Sub UpdateTable_msm_PasReg(ByVal dbCon As OleDbConnection)
        Try
            If unEdService.Tables.ContainsKey("msm_PasReg") AndAlso unEdService.Tables("msm_PasReg").RowCount > 0 Then
                Dim sDT_PasReg As DataTable = unEdService.Tables("msm_PasReg").DataTable
                Dim sDTExp_PasReg As DataTable = Nothing
                Dim sDaExp_PasReg As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_PasReg order by OBJECTID", sDTExp_PasReg, sDaExp_PasReg)

                Dim bRowIsNew As Boolean = False

                Dim sDRsExp As DataRow() = Nothing
                Dim sDRExp As DataRow = Nothing
                Dim strObjectID As String
                Dim N As Integer = -1

                For i As Integer = 0 To sDT_PasReg.Rows.Count - 1
                    If Not TypeOf sDT_PasReg.Rows.Item(i).Item("LinkID") Is System.DBNull Then
                        strObjectID = sDT_PasReg.Rows.Item(i).Item("LinkID").ToString
                        ' The LinkID is compared as text, and the first matching target row is
                        ' reused.
                        sDRsExp = sDTExp_PasReg.Select(String.Format("LinkID='{0}'", strObjectID))
                        If sDRsExp.Length > 0 Then
                            sDRExp = sDRsExp(0)
                            bRowIsNew = False
                        Else
                            sDRExp = sDTExp_PasReg.NewRow()
                            ' A new row gets id 1 in an empty table, or MAX(OBJECTID)+1 otherwise.
                            If sDTExp_PasReg.Rows.Count < 1 Then
                                sDRExp.Item("OBJECTID") = 1
                            Else
                                sDRExp.Item("OBJECTID") = CInt(sDTExp_PasReg.Compute("MAX(OBJECTID)", "")) + 1
                            End If
                            sDRExp.Item("LinkID") = strObjectID
                            bRowIsNew = True
                        End If

                        If Not TypeOf sDT_PasReg.Rows.Item(i).Item("TypeNo") Is System.DBNull Then
                            N = CInt(sDT_PasReg.Rows.Item(i).Item("TypeNo"))
                            ' Type codes are translated: 2 stays 2, 3 becomes 1, and any other
                            ' value is written unchanged, e.g. a source TypeNo of 3 is stored as
                            ' 1.
                            Select Case N
                                Case 2   '2 = Weir
                                    N = 2
                                Case 3   '3 = Pump Station
                                    N = 1

                            End Select

                            sDRExp.Item("TypeNo") = N
                        Else
                            ' A null source type clears the target's TypeNo, including on an
                            ' existing row.
                            sDRExp.Item("TypeNo") = DBNull.Value
                        End If

                        sDRExp.Item("FunctionID") = sDT_PasReg.Rows.Item(i).Item("FunctionID")
                        sDRExp.Item("ControlNodeAID") = sDT_PasReg.Rows.Item(i).Item("ControlNodeAID")
                        sDRExp.Item("ControlNodeBID") = sDT_PasReg.Rows.Item(i).Item("ControlNodeBID")
                        ' Only new rows need adding. Edited existing rows are already in the table
                        ' and are sent as modified by Update.
                        If bRowIsNew = True Then sDTExp_PasReg.Rows.Add(sDRExp)
                    End If
                Next

                Try
                    sDaExp_PasReg.Update(sDTExp_PasReg)
                    sDTExp_PasReg.AcceptChanges()
                Catch ex As Exception
                    ' report an error
                    GlobalWriteError("unEdExportMikeUrban:UpdateTable_msm_PasReg", ex, "")
                End Try

                sDTExp_PasReg.Dispose()
                sDTExp_PasReg = Nothing
                sDaExp_PasReg.Dispose()
                sDaExp_PasReg = Nothing

            End If
        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:UpdateTable_msm_PasReg", ex, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns the byte at position and moves the ByRef cursor one step forward, so repeated calls
    ''' read the array in sequence. If position is out of range, the error is logged, 0 is returned
    ''' and the cursor does not move.
    ''' </summary>
    Private Function GetByteFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Byte
        Dim byte_value As Byte = 0
        Try
            byte_value = byte_array(position)
            position += 1

        Catch ex As Exception
            ' report an error
            GlobalWriteError("unEdExportMikeUrban:GetByteFromByteArray", ex, "")
        End Try
        Return byte_value
    End Function

End Module
