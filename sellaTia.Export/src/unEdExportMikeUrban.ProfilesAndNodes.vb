' Copies network features into model database tables held as in-memory DataTables and written back
' through OleDb data adapters: cross-section profile points, nodes with their shape index and
' storage geometry tables, and links. SaveNodeTable and SaveLinkTable load each target table,
' delete rows of disabled features when synchronizing, then update the row whose MUID matches each
' enabled feature or insert a new one, and finally push every table back with its own adapter. New
' rows take MAX(OBJECTID)+1 from the in-memory table, so IDs build on rows added earlier in the
' same run. Nodes of TypeNo 2 also own one ms_Tab row and a set of ms_TabD rows keyed by the node
' ID, which UpdateGeometryOfNode rebuilds and DeleteNode removes. Each method catches its own
' exceptions and logs them through GlobalWriteError.
Imports sellaTia.Common
Imports sellaTia.Common.unWkbTools
Imports sellaTia.TypeLib

Imports System.Data.OleDb

Partial Module unEdExportMikeUrban

#Region "--- PROFILE SHAPE --- "

    ''' <summary>
    ''' Replaces all point rows of one cross-section in sDT with the vertices of the feature's SHAPE
    ''' and returns the profile type from GetProfileShape: 1, 3, or -1 when there is no usable
    ''' shape. The type comes back even when GetProfileShape rejects the shape for too few points,
    ''' so a caller can receive 1 or 3 while no rows were written.
    ''' </summary>
    Private Function UpdateProfileShape(ByVal data_to_insert As DataRow,
                                        ByRef sDT As DataTable) As Integer
        Dim prf_type_no As Integer = -1
        Try
            ' Old points are removed before the shape is read, so a profile whose shape cannot be
            ' read ends up with no point rows at all. Single quotes in the name are doubled so the
            ' Select filter stays a valid string literal.
            Dim rows() As DataRow = sDT.Select(String.Format("CrsID='{0}'", data_to_insert("nazev").ToString().Replace("'", "''")))
            If rows.Length > 0 Then
                For i = 0 To rows.Length - 1
                    rows(i).Delete()
                Next
            End If

            Dim x() As Double = Nothing
            Dim y() As Double = Nothing
            If GetProfileShape(data_to_insert, prf_type_no, x, y) = True Then
                Dim new_row As DataRow
                ' MAX(OBJECTID) is computed again for every point, so each added row raises the
                ' next ID; with a current maximum of 7 and three vertices the new rows get 8, 9
                ' and 10, with Sqn 1, 2 and 3.
                For i = 0 To x.Length - 1
                    new_row = sDT.NewRow
                    If IsDBNull(sDT.Compute("MAX(OBJECTID)", "")) Then
                        new_row("OBJECTID") = 1
                    Else
                        new_row("OBJECTID") = CInt(sDT.Compute("MAX(OBJECTID)", "")) + 1
                    End If

                    new_row("CrsID") = data_to_insert("nazev")
                    new_row("Sqn") = i + 1

                    ' Type 1 stores x as WZ and y as HX, type 3 swaps them; any other type leaves
                    ' both columns empty on the new rows.
                    If prf_type_no = 1 Then
                        new_row("WZ") = x(i)
                        new_row("HX") = y(i)
                    ElseIf prf_type_no = 3 Then
                        new_row("HX") = x(i)
                        new_row("WZ") = y(i)
                    End If
                    sDT.Rows.Add(new_row)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateProfileShape", ex, "")
        End Try
        Return prf_type_no
    End Function

    ''' <summary>
    ''' Reads the SHAPE blob into coordinate arrays and maps the geometry code returned by
    ''' GetWKBObjectFromByteArray to a profile type: code 2 gives 1, code 3 gives 3. Returns True
    ''' only when a code-2 shape has at least two points or a code-3 shape at least three; a DBNull
    ''' SHAPE or any error gives False with type_no left at -1 or at the mapped value.
    ''' </summary>
    Friend Function GetProfileShape(ByVal data_to_insert As DataRow, ByRef type_no As Integer, ByRef x() As Double, ByRef y() As Double) As Boolean
        Dim bReturn As Boolean = False
        Try
            ' type_no is reset first so a ByRef value from an earlier call never leaks into the
            ' result.
            type_no = -1
            If data_to_insert("SHAPE").GetType IsNot GetType(System.DBNull) Then
                Dim sShapeBytes() As Byte = DirectCast(data_to_insert("SHAPE"), Byte())
                Dim intGeomType As Integer = GetWKBObjectFromByteArray(x, y, sShapeBytes)

                If intGeomType = 2 Then
                    type_no = 1
                ElseIf intGeomType = 3 Then
                    type_no = 3
                End If

                ' A code-2 shape with a single point, or a code-3 shape with two, still sets
                ' type_no but returns False, so UpdateProfileShape writes no rows for it.
                If (intGeomType = 2 AndAlso x.Length > 1) OrElse (intGeomType = 3 AndAlso x.Length > 2) Then
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetProfileShape", ex, "")
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Removes every point row of the profile named in data_to_delete and then the given profile
    ''' row itself; nothing is written to the database here, the deletions stay pending in the
    ''' tables.
    ''' </summary>
    Private Sub DeleteProfile(ByVal data_to_delete As DataRow,
                              ByRef row As DataRow,
                              ByRef sDT As DataTable)
        Try
            Dim rows() As DataRow = sDT.Select(String.Format("CrsID='{0}'", data_to_delete("nazev").ToString().Replace("'", "''")))
            If rows.Length > 0 Then
                For i = 0 To rows.Length - 1
                    rows(i).Delete()
                Next
            End If

            ' The profile row is deleted after its points, so if finding or deleting a point fails
            ' the catch leaves the profile row in place.
            row.Delete()

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteProfile", ex, "")
        End Try
    End Sub

#End Region

#Region "--- NODES ---"

    ''' <summary>
    ''' Synchronizes the node table and its companion tables with the enabled features of the node
    ''' layer. All four tables are loaded first, deletions for disabled nodes run before updates,
    ''' and each table is saved separately at the end. In synchronization mode with zero enabled
    ''' nodes, lastValue is -1, the update loop is skipped, and only the deletions get saved.
    ''' </summary>
    Private Sub SaveNodeTable(ByVal dbCon As OleDb.OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim sNodes As List(Of IFeature) = unEdService.Table("k_uzel").SelectFeatures("ENABLED=True")
            ' With no enabled nodes the method returns before anything is loaded, unless
            ' synchronization deletions are to be done.
            If sNodes Is Nothing OrElse (sNodes.Count < 1 AndAlso boolSynchronization = False) Then Exit Sub

            ' The grid size of the node spatial index is read once here and passed to every shape
            ' index update.
            Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "msm_Node")
            Dim sTableStructData As IFeatureTable = unEdService.Table("c_data")

            Dim sDTNode As DataTable = Nothing
            Dim sDTNodeAda As OleDbDataAdapter = Nothing
            ' Every table is loaded with a matching adapter; the adapter is kept so the same
            ' object can later write back the rows added, changed and deleted in memory.
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_Node order by OBJECTID", sDTNode, sDTNodeAda)

            Dim sDTNodeShapeIndex As DataTable = Nothing
            Dim sDTNodeShapeIndexAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_Node_SHAPE_Index order by IndexedObjectId", sDTNodeShapeIndex, sDTNodeShapeIndexAda)

            Dim sDTTab As DataTable = Nothing
            Dim sDTTabAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM ms_Tab order by MUID", sDTTab, sDTTabAda)

            Dim sDTTabD As DataTable = Nothing
            Dim sDTTabDAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM ms_TabD order by TabID, Sqn", sDTTabD, sDTTabDAda)

            Dim rows() As DataRow
            ' Only disabled nodes that already have a row with their MUID are removed; disabled
            ' nodes never exported are skipped.
            If boolSynchronization = True Then
                Dim sNodes_to_delete As List(Of IFeature) = unEdService.Table("k_uzel").SelectFeatures("ENABLED=False")
                If sNodes_to_delete IsNot Nothing AndAlso sNodes_to_delete.Count > 0 Then
                    For i = 0 To sNodes_to_delete.Count - 1
                        rows = sDTNode.Select(String.Format("MUID='{0}'", sNodes_to_delete(i).sellaTiaID))
                        If rows.Length > 0 Then
                            DeleteNode(sNodes_to_delete(i), rows(0), sDTNodeShapeIndex, sDTTab, sDTTabD)
                        End If
                    Next
                End If
            End If

            ' Progress is reported only when the rounded percentage changes. With 4 nodes the loop
            ' reports 0, 25, 50 and 75; 100 is never sent from here.
            Dim lastValue As Integer = sNodes.Count - 1
            Dim percent As Integer = 0
            unEdService.ProgressValue(percent)

            For i = 0 To lastValue
                If CInt(100 * i / (lastValue + 1)) <> percent Then
                    percent = CInt(100 * i / (lastValue + 1))
                    unEdService.ProgressValue(percent)
                End If

                ' A node is matched to an existing row by MUID only; the first match is updated
                ' and any further rows with the same MUID are left as they are.
                rows = sDTNode.Select(String.Format("MUID='{0}'", sNodes(i).sellaTiaID))
                If rows.Length > 0 Then
                    UpdateNode(sNodes(i), sTableStructData, idxGridSize, rows(0), sDTNodeShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)
                Else
                    InsertNewNode(sNodes(i), sTableStructData, idxGridSize, sDTNode, sDTNodeShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)
                End If
            Next

            ' Each table is saved on its own and failures are logged, so one failing table does
            ' not stop the others. AcceptChanges runs only after a successful Update, which keeps
            ' the pending changes of a failed table.
            Try
                sDTNodeAda.Update(sDTNode)
                sDTNode.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveNodeTable", ex, "msm_Node")
            End Try
            Try
                sDTNodeShapeIndexAda.Update(sDTNodeShapeIndex)
                sDTNodeShapeIndex.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveNodeTable", ex, "msm_Node_SHAPE_Index")
            End Try
            Try
                sDTTabAda.Update(sDTTab)
                sDTTab.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveNodeTable", ex, "ms_Tab")
            End Try
            Try
                sDTTabDAda.Update(sDTTabD)
                sDTTabD.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveNodeTable", ex, "ms_TabD")
            End Try

            ' Tables and adapters are disposed only on the success path; an exception earlier in
            ' the method skips this block.
            sDTNode.Dispose() : sDTNode = Nothing
            sDTNodeAda.Dispose() : sDTNodeAda = Nothing

            sDTNodeShapeIndex.Dispose() : sDTNodeShapeIndex = Nothing
            sDTNodeShapeIndexAda.Dispose() : sDTNodeShapeIndexAda = Nothing

            sDTTab.Dispose() : sDTTab = Nothing
            sDTTabAda.Dispose() : sDTTabAda = Nothing

            sDTTabD.Dispose() : sDTTabD = Nothing
            sDTTabDAda.Dispose() : sDTTabDAda = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveNodeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a row for a node that has none yet, with OBJECTID set to MAX(OBJECTID)+1 of the node
    ''' table, or 1 when the table is empty.
    ''' </summary>
    Private Sub InsertNewNode(ByVal uzel As IFeature,
                              ByVal sTableStructData As IFeatureTable,
                              ByVal idxGridSize As Double,
                              ByRef sDTNode As DataTable,
                              ByRef sDTNodeShapeIndex As DataTable,
                              ByRef sDTTab As DataTable,
                              ByRef sDTTabD As DataTable,
                              ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim intNextID As Integer = 1
            Dim row As DataRow = sDTNode.NewRow
            If Not IsDBNull(sDTNode.Compute("MAX(OBJECTID)", "")) Then
                intNextID = CInt(sDTNode.Compute("MAX(OBJECTID)", "")) + 1
            End If

            ' OBJECTID must be set before UpdateNode runs, because UpdateNode uses it as the key
            ' of the shape index row.
            row("OBJECTID") = intNextID
            row("MUID") = uzel.sellaTiaID

            UpdateNode(uzel, sTableStructData, idxGridSize, row, sDTNodeShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)

            ' The row is added only after UpdateNode has filled it. UpdateNode logs its own
            ' errors, so the row is added even when it was only partly filled.
            sDTNode.Rows.Add(row)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewNode", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a node row, new or existing, from the feature's attributes and geometry, and keeps the
    ''' related shape index row and storage geometry tables in step. ExpSynch_NodeGeometry and
    ''' ExpSynch_NodeTopo decide whether those related tables are touched.
    ''' </summary>
    Private Sub UpdateNode(ByVal uzel As IFeature,
                           ByVal sTableStructData As IFeatureTable,
                           ByVal idxGridSize As Double,
                           ByRef row As DataRow,
                           ByRef sDTNodeShapeIndex As DataTable,
                           ByRef sDTTab As DataTable,
                           ByRef sDTTabD As DataTable,
                           ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            ' An empty level on the feature clears the stored level instead of keeping the old
            ' one.
            If uzel.DataRow("dno").GetType IsNot GetType(System.DBNull) Then
                row("InvertLevel") = uzel.DataRow("dno")
            Else
                row("InvertLevel") = DBNull.Value
            End If

            If uzel.DataRow("teren").GetType IsNot GetType(System.DBNull) Then
                row("GroundLevel") = uzel.DataRow("teren")
            Else
                row("GroundLevel") = DBNull.Value
            End If

            ' TypeNo follows SubType bands: 150 gives 1, 250 gives 2 and 300 or more gives 3. Only
            ' type 2 links to a geometry table, through GeometryID set to the node's own ID.
            If uzel.SubType < 200 Then
                row("TypeNo") = 1
            ElseIf uzel.SubType < 300 Then
                row("TypeNo") = 2

                If ExpSynch_NodeGeometry Then UpdateGeometryOfNode(uzel, sTableStructData.DataTable, sDTTab, sDTTabD)

                row("GeometryID") = uzel.sellaTiaID
            Else
                row("TypeNo") = 3
            End If

            Dim intValue As Integer = 0
            Dim dblValue As Double = 0

            ' A code of -1 is treated as "not set" and stored as NULL, the same as an empty value.
            If uzel.DataRow("c_system_odvodneni").GetType IsNot GetType(System.DBNull) Then
                intValue = Convert.ToInt32(uzel.DataRow("c_system_odvodneni"))
                If intValue <> -1 Then
                    row("NetTypeNo") = intValue
                Else
                    row("NetTypeNo") = DBNull.Value
                End If
            Else
                row("NetTypeNo") = DBNull.Value
            End If

            ' The stored diameter is the larger of the computed width and the value already in the
            ' row, so it only grows: an existing 1.2 against a computed 1.0 stays 1.2. When
            ' Diameter is empty, the computed value is taken.
            dblValue = GetNodeDiameterWidth(uzel)
            If (row("Diameter") Is DBNull.Value) Then
            Else
                Dim dbl As Double = CDbl(row("Diameter"))
                If (dbl > dblValue) Then dblValue = dbl
            End If
            row("Diameter") = dblValue

            row("Enabled") = 1

            ' An empty note leaves the existing Description untouched instead of clearing it.
            If uzel.DataRow("poznamka").GetType IsNot GetType(System.DBNull) Then
                row("Description") = uzel.DataRow("poznamka").ToString.Trim
            End If

            ' Optional Attributes ---------------------
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                Dim strValue As String = String.Empty
                ' Each optional attribute is copied only when its name exists both in the
                ' feature's source table and in the node table, so attributes the target database
                ' lacks are skipped.
                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    If uzel.Parent.DataTable.Columns.Contains(pair.Key) AndAlso row.Table.Columns.Contains(pair.Key) Then
                        ' The type is taken from the dictionary's DataColumn, not from the node
                        ' table. The string test comes first, so a string attribute whose name
                        ' ends in "_S" is still handled as text.
                        If pair.Value.DataType Is GetType(System.String) Then
                            strValue = uzel.DataRow(pair.Key).ToString.Trim
                            ' One pair of surrounding single quotes is removed, so a value of
                            ' 'abc' is stored as abc.
                            If strValue.StartsWith("'") AndAlso strValue.EndsWith("'") Then
                                strValue = strValue.Substring(1, strValue.Length - 2)
                            End If
                            row(pair.Key) = strValue
                        ElseIf pair.Key.Substring(pair.Key.Length - 2, 2).Equals("_S") Then
                            If uzel.DataRow(pair.Key).GetType IsNot GetType(System.DBNull) Then
                                intValue = Convert.ToInt32(uzel.DataRow(pair.Key))
                                If intValue <> -1 Then
                                    row(pair.Key) = intValue
                                Else
                                    row(pair.Key) = DBNull.Value
                                End If
                            Else
                                row(pair.Key) = DBNull.Value
                            End If
                        Else
                            ' Other attributes are copied unchanged. An empty source value is
                            ' replaced by the default of the dictionary's column rather than by
                            ' NULL.
                            If uzel.DataRow(pair.Key) IsNot DBNull.Value Then
                                row(pair.Key) = uzel.DataRow(pair.Key)
                            Else
                                row(pair.Key) = pair.Value.DefaultValue
                            End If
                        End If
                    End If
                Next
            End If

            ' SHAPE
            If ExpSynch_NodeTopo = True Then
                Dim p As Integer = 0
                ' The 20-byte buffer holds one Integer and two Doubles, written in order: the
                ' value 1, then X and Y of the first vertex of the feature's geometry.
                Dim bteArr(19) As Byte

                SetIntegerToByteArray(1, p, bteArr)
                SetDoubleToByteArray(uzel.GraphicObject.Vertexes(0).X, p, bteArr)
                SetDoubleToByteArray(uzel.GraphicObject.Vertexes(0).Y, p, bteArr)

                row("SHAPE") = bteArr

                ' The shape index row is keyed by the node's OBJECTID. It is updated when present
                ' and created otherwise, so each exported node has one index row.
                Dim rows() As DataRow = sDTNodeShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))

                If rows.Length > 0 Then
                    UpdatePointObjectShapeIndexTable(uzel, idxGridSize, rows(0))
                Else
                    Dim row_new As DataRow = sDTNodeShapeIndex.NewRow
                    row_new("IndexedObjectId") = row("OBJECTID")
                    UpdatePointObjectShapeIndexTable(uzel, idxGridSize, row_new)
                    sDTNodeShapeIndex.Rows.Add(row_new)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateNode", ex, "")
        End Try
    End Sub

#Region "--- GEOMETRY of User Specified and Pipe Crossectional Shape --- "
    ''' <summary>
    ''' Makes sure a node has an ms_Tab row keyed by its ID, creating it with the next OBJECTID when
    ''' missing. It then lets UpdateGeometryTables fill that row and rebuild the node's ms_TabD
    ''' rows. A new ms_Tab row is added only after it has been filled.
    ''' </summary>
    Private Sub UpdateGeometryOfNode(ByVal uzel As sellaTia.TypeLib.IFeature, _
                                     ByVal geometry_dt As DataTable, _
                                     ByRef sDTTab As DataTable, _
                                     ByRef sDTTabD As DataTable)
        Try
            Dim row() As DataRow = sDTTab.Select(String.Format("MUID='{0}'", uzel.sellaTiaID))
            If row.Length > 0 Then
                UpdateGeometryTables(uzel, geometry_dt, row(0), sDTTabD)
            Else
                Dim row_new As DataRow = sDTTab.NewRow
                If IsDBNull(sDTTab.Compute("MAX(OBJECTID)", "")) Then
                    row_new("OBJECTID") = 1
                Else
                    row_new("OBJECTID") = CInt(sDTTab.Compute("MAX(OBJECTID)", "")) + 1
                End If
                row_new("MUID") = uzel.sellaTiaID

                UpdateGeometryTables(uzel, geometry_dt, row_new, sDTTabD)

                sDTTab.Rows.Add(row_new)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateGeometryOfNode", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the ms_Tab row to TypeNo 31 with the geometry description, then replaces all ms_TabD
    ''' rows of the node with one row per height. Each row stores height, Sc and Sa as Value1 to
    ''' Value3, and Sqn counts from 1.
    ''' </summary>
    Private Sub UpdateGeometryTables(ByVal uzel As IFeature, ByVal geometry_dt As DataTable, _
                                     ByRef row As DataRow, ByRef sDTTabD As DataTable)
        Try
            Dim h() As Double = Nothing
            Dim Sc() As Double = Nothing
            Dim Sa() As Double = Nothing
            Dim strDesc As String = String.Empty
            GetGeometryOfNode(uzel, geometry_dt, h, Sc, Sa, strDesc)

            ' TypeNo and Description are written before the array check, so the ms_Tab row is
            ' updated even when no geometry could be read.
            row("TypeNo") = 31
            row("Description") = strDesc
            ' If any array is missing, the old ms_TabD rows are kept unchanged rather than
            ' deleted.
            If h Is Nothing OrElse Sc Is Nothing OrElse Sa Is Nothing Then Exit Sub

            Dim rows() As DataRow = sDTTabD.Select(String.Format("TabID='{0}'", uzel.sellaTiaID))

            Dim num_of_rows As Integer = rows.Length
            If num_of_rows > 0 Then
                num_of_rows -= 1
                For i = 0 To num_of_rows
                    rows(i).Delete()
                Next
            End If

            ' The row count follows h; Sc and Sa are read at the same index, so they must be at
            ' least as long as h. The box fallback has two heights and so gives Sqn 1 and 2.
            num_of_rows = h.Length - 1
            For i = 0 To num_of_rows
                Dim new_row As DataRow = sDTTabD.NewRow
                If IsDBNull(sDTTabD.Compute("MAX(OBJECTID)", "")) Then
                    new_row("OBJECTID") = 1
                Else
                    new_row("OBJECTID") = CInt(sDTTabD.Compute("MAX(OBJECTID)", "")) + 1
                End If
                new_row("TabID") = uzel.sellaTiaID
                new_row("Sqn") = i + 1
                new_row("Value1") = h(i)
                new_row("Value2") = Sc(i)
                new_row("Value3") = Sa(i)
                sDTTabD.Rows.Add(new_row)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateGeometryTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Produces height, Sc and Sa arrays plus a description for a storage node, either from the two
    ''' shape blobs of a matching c_data row or from a box built from the node's attributes. Returns
    ''' True only when a c_data row was used; UpdateGeometryTables ignores the result and relies on
    ''' the arrays.
    ''' </summary>
    Private Function GetGeometryOfNode(ByVal uzel As IFeature, ByVal geometry_dt As DataTable, _
                                       ByRef h() As Double, ByRef Sc() As Double, _
                                       ByRef Sa() As Double, ByRef strDesc As String) As Boolean
        Dim bReturn As Boolean = False
        Try
            ' Only c_data rows whose nazev equals the node ID and whose typ is 1 qualify; when
            ' there are several, the first is used.
            Dim rows() As DataRow = geometry_dt.Select(String.Format("nazev='{0}' and typ=1", uzel.sellaTiaID))
            If rows.Length > 0 Then
                Dim sShapeBytes() As Byte = DirectCast(rows(0)("h1"), Byte())
                ' Both blobs write their second coordinate into h, so the heights kept are those
                ' from h2, while Sc comes from h1's first coordinates and Sa from h2's.
                GetWKBObjectFromByteArray(Sc, h, sShapeBytes)

                sShapeBytes = DirectCast(rows(0)("h2"), Byte())
                GetWKBObjectFromByteArray(Sa, h, sShapeBytes)

                ' An empty note falls back to a fixed description text.
                If rows(0)("poznamka").GetType IsNot GetType(System.DBNull) Then
                    strDesc = rows(0)("poznamka").ToString
                Else
                    strDesc = "Data from BraraRex"
                End If

                bReturn = True
            Else
                ' Each missing attribute defaults to 2, so a node with no levels, width or length
                ' becomes a 2x2x2 box.
                Dim depth As Double = 2
                If (uzel.DataRow("dno").GetType IsNot GetType(System.DBNull)) AndAlso (uzel.DataRow("teren").GetType IsNot GetType(System.DBNull)) Then
                    ' Depth is ground level minus invert level, rounded to three decimals: teren
                    ' 245.1234 and dno 243.0 give 2.123. It is used only when both levels are
                    ' present.
                    depth = Math.Round(CDbl(uzel.DataRow("teren")) - CDbl(uzel.DataRow("dno")), 3)
                End If

                Dim width As Double = 2
                If uzel.DataRow("sirka").GetType IsNot GetType(System.DBNull) Then
                    width = CDbl(uzel.DataRow("sirka"))
                End If

                Dim length As Double = 2
                If uzel.DataRow("delka").GetType IsNot GetType(System.DBNull) Then
                    length = CDbl(uzel.DataRow("delka"))
                End If

                ' Fallback is a prismatic box: h = [0, depth], Sc grows from 0 to width*depth, and
                ' Sa stays at width*length. For width 1.5, length 2 and depth 3 this gives h [0,
                ' 3], Sc [0, 4.5], Sa [3, 3] and the description "BraraRex: 1.5x2x3".
                ReDim h(1) : h(0) = 0 : h(1) = depth
                ReDim Sc(1) : Sc(0) = 0 : Sc(1) = (width * depth)
                ReDim Sa(1) : Sa(0) = (width * length) : Sa(1) = (width * length)

                strDesc = String.Format("BraraRex: {0}x{1}x{2}", width, length, depth)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetGeometryOfNode", ex, "")
        End Try
        Return bReturn
    End Function
#End Region

    ''' <summary>
    ''' Removes a node's row together with its shape index row and, for TypeNo 2, its ms_Tab row and
    ''' all its ms_TabD rows. The deletions stay pending until SaveNodeTable runs the adapters.
    ''' </summary>
    Private Sub DeleteNode(ByVal uzel As IFeature,
                           ByRef row As DataRow,
                           ByRef sDTNodeShapeIndex As DataTable,
                           ByRef sDTTab As DataTable,
                           ByRef sDTTabD As DataTable)
        Try
            Dim rows() As DataRow
            ' Only type 2 nodes own geometry rows. Just the first ms_Tab match is deleted, while
            ' every ms_TabD row with the node's TabID is deleted.
            If CInt(row("TypeNo")) = 2 Then
                rows = sDTTab.Select(String.Format("MUID='{0}'", uzel.sellaTiaID))
                If rows.Length > 0 Then
                    rows(0).Delete()
                End If

                rows = sDTTabD.Select(String.Format("TabID='{0}'", uzel.sellaTiaID))
                If rows.Length > 0 Then
                    For i = 0 To rows.Length - 1
                        rows(i).Delete()
                    Next
                End If
            End If

            ' OBJECTID is read here, before row.Delete(), because the current values of a deleted
            ' DataRow can no longer be read.
            rows = sDTNodeShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If

            row.Delete()
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteNode", ex, "")
        End Try
    End Sub

#End Region

#Region "--- LINKS ---"

    ''' <summary>
    ''' Does for links what SaveNodeTable does for nodes. Enabled link features are matched by MUID
    ''' and updated or inserted, and disabled ones are deleted when synchronizing. The same early
    ''' exit applies when there are no enabled links and synchronization is off.
    ''' </summary>
    Private Sub SaveLinkTable(ByVal dbCon As OleDb.OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim sLinks As List(Of IFeature) = unEdService.Table("k_usek").SelectFeatures("ENABLED=True")
            If sLinks Is Nothing OrElse (sLinks.Count < 1 AndAlso boolSynchronization = False) Then Exit Sub

            Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "msm_Link")
            Dim sTableStructData As IFeatureTable = unEdService.Table("c_data")

            Dim sDTLink As DataTable = Nothing
            Dim sDTLinkAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_Link order by OBJECTID", sDTLink, sDTLinkAda)

            Dim sDTLinkShapeIndex As DataTable = Nothing
            Dim sDTLinkShapeIndexAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM msm_Link_SHAPE_Index order by IndexedObjectId", sDTLinkShapeIndex, sDTLinkShapeIndexAda)

            Dim sDTTab As DataTable = Nothing
            Dim sDTTabAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM ms_Tab order by MUID", sDTTab, sDTTabAda)

            Dim sDTTabD As DataTable = Nothing
            Dim sDTTabDAda As OleDbDataAdapter = Nothing
            GetDataTableAdapter(dbCon, "SELECT * FROM ms_TabD order by TabID, Sqn", sDTTabD, sDTTabDAda)

            Dim rows() As DataRow
            If boolSynchronization = True Then
                Dim sLinks_to_delete As List(Of IFeature) = unEdService.Table("k_usek").SelectFeatures("ENABLED=False")
                If sLinks_to_delete IsNot Nothing AndAlso sLinks_to_delete.Count > 0 Then
                    For i = 0 To sLinks_to_delete.Count - 1
                        rows = sDTLink.Select(String.Format("MUID='{0}'", sLinks_to_delete(i).sellaTiaID))
                        If rows.Length > 0 Then
                            DeleteLink(sLinks_to_delete(i), rows(0), sDTLinkShapeIndex, sDTTab, sDTTabD)
                        End If
                    Next
                End If
            End If

            Dim lastValue As Integer = sLinks.Count - 1
            Dim percent As Integer = 0
            unEdService.ProgressValue(percent)

            For i = 0 To lastValue
                If CInt(100 * i / (lastValue + 1)) <> percent Then
                    percent = CInt(100 * i / (lastValue + 1))
                    unEdService.ProgressValue(percent)
                End If

                rows = sDTLink.Select(String.Format("MUID='{0}'", sLinks(i).sellaTiaID))
                If rows.Length > 0 Then
                    ' Whether the link table has FROMNODE and TONODE columns is checked on each
                    ' call and passed to UpdateLink as two flags.
                    UpdateLink(sLinks(i), sTableStructData, idxGridSize, rows(0), sDTLinkShapeIndex, sDTTab, sDTTabD, sDTLink.Columns.Contains("FROMNODE"), sDTLink.Columns.Contains("TONODE"), sOptionalAttributes)
                Else
                    InsertNewLink(sLinks(i), sTableStructData, idxGridSize, sDTLink, sDTLinkShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)
                End If
            Next

            ' The link table and its shape index are each saved in their own Try block, and
            ' AcceptChanges follows only a successful Update, as in SaveNodeTable.
            Try
                sDTLinkAda.Update(sDTLink)
                sDTLink.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveLinkTable", ex, "msm_Link")
            End Try
            Try
                sDTLinkShapeIndexAda.Update(sDTLinkShapeIndex)
                sDTLinkShapeIndex.AcceptChanges()
            Catch ex As Exception
                GlobalWriteError("unEdExportMikeUrban:SaveLinkTable", ex, "msm_Link_SHAPE_Index")
            End Try

            sDTLink.Dispose() : sDTLink = Nothing
            sDTLinkAda.Dispose() : sDTLinkAda = Nothing

            sDTLinkShapeIndex.Dispose() : sDTLinkShapeIndex = Nothing
            sDTLinkShapeIndexAda.Dispose() : sDTLinkShapeIndexAda = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveLinkTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a row for a link that has none yet, with OBJECTID set to MAX(OBJECTID)+1 of the link
    ''' table, or 1 when the table is empty. The row is added only after UpdateLink has filled it.
    ''' </summary>
    Private Sub InsertNewLink(ByVal usek As IFeature,
                              ByVal sTableStructData As IFeatureTable,
                              ByVal idxGridSize As Double,
                              ByRef sDTLink As DataTable,
                              ByRef sDTLinkShapeIndex As DataTable,
                              ByRef sDTTab As DataTable,
                              ByRef sDTTabD As DataTable,
                              ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim intNextID As Integer = 1
            Dim row As DataRow = sDTLink.NewRow
            If Not IsDBNull(sDTLink.Compute("MAX(OBJECTID)", "")) Then
                intNextID = CInt(sDTLink.Compute("MAX(OBJECTID)", "")) + 1
            End If

            ' OBJECTID and MUID are set before UpdateLink so the new row carries its identity
            ' while UpdateLink fills it.
            row("OBJECTID") = intNextID
            row("MUID") = usek.sellaTiaID

            UpdateLink(usek, sTableStructData, idxGridSize, row, sDTLinkShapeIndex, sDTTab, sDTTabD, sDTLink.Columns.Contains("FROMNODE"), sDTLink.Columns.Contains("TONODE"), sOptionalAttributes)

            sDTLink.Rows.Add(row)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewLink", ex, "")
        End Try
    End Sub

#End Region

End Module
