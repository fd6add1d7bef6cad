' Copies drainage links and pumps from source feature tables into target tables that are read and
' written through OleDb data adapters. For each feature it maps the attribute fields, node
' connections, a binary shape with its length, a spatial index row keyed by OBJECTID, and curve
' rows in ms_Tab and ms_TabD. SavePumpTable drives the pump path. It loads msm_Pump,
' msm_Pump_SHAPE_Index, ms_Tab and ms_TabD into DataTables, deletes rows for disabled pumps when
' synchronizing, updates or inserts each enabled pump by MUID, and then writes every table back.
' UpdateLink and DeleteLink use the same pattern on the link row and tables their caller passes
' in. Module flags (boolSynchronization, ExpSynch_LinkTopo, ExpSynch_PumpTopo, ExpSynch_PumpCurve)
' choose which parts run, and every failure is logged through GlobalWriteError instead of being
' rethrown.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports sellaTia.TypeLib

''' <summary>
''' Export from unEdManager to MikeUrban
''' </summary>
Partial Module unEdExportMikeUrban

#Region "LINK"

    ''' <summary>
    ''' Fills one target link row from the source feature usek. Null source fields mostly leave the
    ''' target value untouched. UpLevel, DwLevel and NetTypeNo are the exception and are reset to
    ''' DBNull. The method can also add or refresh a regulation curve and the row's shape and
    ''' spatial index entry. Changes go only into the in-memory DataTables; nothing is saved here.
    ''' </summary>
    Private Sub UpdateLink(ByVal usek As TypeLib.IFeature, _
                           ByVal sTableStructData As TypeLib.IFeatureTable, _
                           ByVal idxGridSize As Double, _
                           ByRef row As DataRow, _
                           ByRef sDTLinkShapeIndex As DataTable, _
                           ByRef sDTTab As DataTable, _
                           ByRef sDTTabD As DataTable, _
                           ByVal UpdateFromNode As Boolean, _
                           ByVal UpdateToNode As Boolean, _
                           ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        ' Any exception stops the remaining steps for this link and is only logged, so fields set
        ' before the failure stay in the row.
        Try
            'c_material
            If usek.DataRow.Item("c_material").GetType IsNot GetType(System.DBNull) Then
                row("MaterialID") = usek.DataRow.Item("c_material")
            End If
            'c_profil_typ
            If usek.DataRow.Item("c_profil_typ").GetType IsNot GetType(System.DBNull) Then
                ' Maps the source profile code to the target cross-section type. Example: code 4
                ' gives TypeNo 3, with Width taken from sirka and Height from vyska. Code 3 gives
                ' TypeNo 4, with Diameter taken from sirka. Codes outside -1..4 leave TypeNo and
                ' the dimensions unchanged.
                Select Case CInt(usek.DataRow.Item("c_profil_typ"))
                    Case -1 ' Kruhový potrubí
                        row("TypeNo") = 1
                        row("Diameter") = usek.DataRow.Item("vyska")
                    ' Code 0 is the only case that writes CrsID, copying c_profil_nazev, and it
                    ' sets no dimension columns.
                    Case 0 ' Nestandardní profil
                        row("TypeNo") = 2
                        row("CrsID") = usek.DataRow.Item("c_profil_nazev")
                    Case 1 ' Kruhový profil
                        row("TypeNo") = 1
                        row("Diameter") = usek.DataRow.Item("vyska")
                    Case 2 ' Kruhový lichoběžný profil
                        row("TypeNo") = 5
                        row("Diameter") = usek.DataRow.Item("vyska")
                    Case 3 ' Kruhový obdelníkový profil
                        row("TypeNo") = 4
                        row("Diameter") = usek.DataRow.Item("sirka")
                    Case 4 ' Obdelníkový profil
                        row("TypeNo") = 3
                        row("Width") = usek.DataRow.Item("sirka")
                        row("Height") = usek.DataRow.Item("vyska")
                End Select
            End If
            'vtok,vytok
            If usek.DataRow.Item("vtok").GetType IsNot GetType(System.DBNull) Then
                row("UpLevel") = usek.DataRow.Item("vtok")
            Else
                row("UpLevel") = System.DBNull.Value
            End If
            If usek.DataRow.Item("vytok").GetType IsNot GetType(System.DBNull) Then
                row("DwLevel") = usek.DataRow.Item("vytok")
            Else
                row("DwLevel") = System.DBNull.Value
            End If
            'delka
            If usek.DataRow.Item("delka").GetType IsNot GetType(System.DBNull) Then
                row("Length") = usek.DataRow.Item("delka")
            End If
            'sklon
            If usek.DataRow.Item("sklon").GetType IsNot GetType(System.DBNull) Then
                ' The source slope is divided by ten before it is stored. Example: sklon 25 gives
                ' Slope_C 2.5.
                row("Slope_C") = CDbl(usek.DataRow.Item("sklon")) / 10
            End If
            'c_system_odvodneni
            Dim i_typ As Integer
            ' The value -1 is treated like a missing value, so both -1 and DBNull write DBNull
            ' into NetTypeNo. Any other integer is copied as is.
            If usek.DataRow.Item("c_system_odvodneni").GetType IsNot GetType(System.DBNull) Then
                i_typ = Convert.ToInt32(usek.DataRow.Item("c_system_odvodneni"))
                If Not i_typ = -1 Then
                    row("NetTypeNo") = i_typ
                Else
                    row("NetTypeNo") = System.DBNull.Value
                End If
            Else

                row("NetTypeNo") = System.DBNull.Value
            End If
            ' A regulation curve is written only when a function ID is found for this feature's
            ' sellaTiaID. An empty ID skips the ms_Tab and ms_TabD update entirely.
            Dim strFID As String = GetLinRegulationFunctionID(usek.sellaTiaID)
            If strFID.Length > 0 Then
                UpdateLinkRegulationCurve(strFID, sTableStructData.DataTable, sDTTab, sDTTabD)
            End If
            'popis
            If usek.DataRow.Item("poznamka").GetType IsNot GetType(System.DBNull) Then
                row("Description") = usek.DataRow.Item("poznamka").ToString.Trim
            End If

            'optional attributes
            If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                ' Optional attributes are copied only when the key exists both as a column of the
                ' feature's source table and as a column of the target row's table. Other keys are
                ' skipped without any error.
                For Each spair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    'pokud existuje pool atribut
                    If usek.Parent.DataTable.Columns.Contains(spair.Key) Then
                        'pokud existuje target feature column
                        If row.Table.Columns.Contains(spair.Key) Then
                            ' The branch is chosen by the DataType of the dictionary's column, not
                            ' by the target column. String columns receive the trimmed text of the
                            ' source value.
                            If spair.Value.DataType Is GetType(String) Then
                                row.Item(spair.Key) = usek.DataRow.Item(spair.Key).ToString.Trim()
                            ElseIf spair.Key.Substring(spair.Key.Length - 2, 2).Equals("_S") Then
                                If usek.DataRow.Item(spair.Key).GetType IsNot GetType(System.DBNull) Then
                                    i_typ = Convert.ToInt32(usek.DataRow.Item(spair.Key))
                                    If Not i_typ = -1 Then
                                        row.Item(spair.Key) = i_typ
                                    Else
                                        row.Item(spair.Key) = System.DBNull.Value
                                    End If
                                Else
                                    row.Item(spair.Key) = System.DBNull.Value
                                End If
                            Else
                                ' For every other type, a null source value is replaced by the
                                ' dictionary column's DefaultValue rather than by DBNull.
                                If Not TypeOf (usek.DataRow.Item(spair.Key)) Is System.DBNull Then
                                    row.Item(spair.Key) = usek.DataRow.Item(spair.Key)
                                Else
                                    row.Item(spair.Key) = spair.Value.DefaultValue
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' FROMNODE is written only when the caller found the column in the target table and
            ' the connection has a non-empty FeatureID. Otherwise the existing value is kept.
            If UpdateFromNode Then
                If Not usek.FromConnection Is Nothing Then
                    If usek.FromConnection.FeatureID.Length > 0 Then
                        row.Item("FROMNODE") = usek.FromConnection.FeatureID
                    End If
                End If
            End If

            If UpdateToNode Then
                If Not usek.ToConnection Is Nothing Then
                    If usek.ToConnection.FeatureID.Length > 0 Then
                        row.Item("TONODE") = usek.ToConnection.FeatureID
                    End If
                End If
            End If

            If ExpSynch_LinkTopo Then
                ' The shape buffer holds a 48-byte header plus 16 bytes per vertex, one X and one
                ' Y double. Example: 3 vertices give 48 + 48 = 96 bytes, indices 0 to 95. Each
                ' write below is placed at the shared offset i, which starts at zero.
                Dim i As Integer = 0
                'popis vrcholů
                Dim bytes(48 + usek.GraphicObject.Vertexes.Count * 2 * 8 - 1) As Byte
                SetIntegerToByteArray(3, i, bytes)
                'bounding box
                SetDoubleToByteArray(usek.GraphicObject.Extends.Xmin, i, bytes)
                SetDoubleToByteArray(usek.GraphicObject.Extends.Ymin, i, bytes)
                SetDoubleToByteArray(usek.GraphicObject.Extends.Xmax, i, bytes)
                SetDoubleToByteArray(usek.GraphicObject.Extends.Ymax, i, bytes)
                SetIntegerToByteArray(1, i, bytes)
                SetIntegerToByteArray(usek.GraphicObject.Vertexes.Count, i, bytes)
                SetIntegerToByteArray(0, i, bytes)

                ' Vertices are written in their stored order as X, Y pairs after the header.
                ' SHAPE_Length is then computed separately from the same vertex list.
                For idx As Integer = 0 To usek.GraphicObject.Vertexes.Count - 1
                    SetDoubleToByteArray(usek.GraphicObject.Vertexes.Item(idx).X, i, bytes)
                    SetDoubleToByteArray(usek.GraphicObject.Vertexes.Item(idx).Y, i, bytes)
                Next
                row.Item("SHAPE") = bytes
                Dim dbLen As Double = LengthOfPolyline(usek.GraphicObject.Vertexes)
                row.Item("SHAPE_Length") = dbLen

                Dim rowObjectIDTable() As DataRow
                ' The spatial index row is matched on IndexedObjectId = this row's OBJECTID, so
                ' OBJECTID must already be set before this point. If no index row exists, a new
                ' one is filled first and then added to the table.
                rowObjectIDTable = sDTLinkShapeIndex.Select(String.Format("IndexedObjectId={0}", row.Item("OBJECTID")))
                If rowObjectIDTable.Length > 0 Then
                    UpdateLineObjectShapeIndexTable(usek, idxGridSize, rowObjectIDTable(0))
                Else
                    Dim rowNewObjectTable As DataRow = sDTLinkShapeIndex.NewRow
                    rowNewObjectTable.Item("IndexedObjectId") = row.Item("OBJECTID")
                    UpdateLineObjectShapeIndexTable(usek, idxGridSize, rowNewObjectTable)
                    sDTLinkShapeIndex.Rows.Add(rowNewObjectTable)
                End If
            End If

        Catch ex As Exception
            ' Errors are logged with the method name and never rethrown, so the calling loop goes
            ' on with the next feature.
            GlobalWriteError("unEdExportMikeUrban:UpdateLink", ex, "")
        End Try
    End Sub

#Region "LINK REGULATION CURVE"

    ''' <summary>
    ''' Finds the ms_Tab header row whose MUID equals FunctionID, or creates one, and lets
    ''' UpdateLinkRegulationCurveTables fill it and its ms_TabD rows. A new header is added to
    ''' sDTTab only after it has been filled.
    ''' </summary>
    Private Sub UpdateLinkRegulationCurve(ByVal FunctionID As String, _
                                      ByVal dt As DataTable, _
                                      ByRef sDTTab As DataTable, _
                                      ByRef sDTTabD As DataTable)
        Try
            Dim drTab() As DataRow
            drTab = sDTTab.Select(String.Format("MUID='{0}'", FunctionID))
            If drTab.Length > 0 Then
                UpdateLinkRegulationCurveTables(FunctionID, dt, drTab(0), sDTTabD)
            Else
                Dim rowTab As DataRow
                rowTab = sDTTab.NewRow
                ' Compute returns DBNull on an empty table, so the first header gets OBJECTID 1.
                ' Otherwise the new ID is the current maximum plus one, for example MAX 7 gives 8.
                If IsDBNull(sDTTab.Compute("MAX(OBJECTID)", "")) Then
                    rowTab.Item("OBJECTID") = 1
                Else
                    rowTab.Item("OBJECTID") = CInt(sDTTab.Compute("MAX(OBJECTID)", "")) + 1
                End If
                rowTab.Item("MUID") = FunctionID
                UpdateLinkRegulationCurveTables(FunctionID, dt, rowTab, sDTTabD)
                sDTTab.Rows.Add(rowTab)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateLinkRegulationCurve", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the header's TypeNo and Description from the source curve, then replaces every ms_TabD
    ''' point row for this TabID with the curve's h/Q pairs.
    ''' </summary>
    Private Sub UpdateLinkRegulationCurveTables(ByVal FunctionID As String, _
                                      ByVal dt As DataTable, _
                                      ByRef row As DataRow, _
                                      ByRef sDTTabD As DataTable)
        Try
            Dim h() As Double = Nothing
            Dim Q() As Double = Nothing
            Dim curve_type As Integer = 0
            Dim strDESC As String = String.Empty

            ' Source curve type 2 gives TypeNo 5, and type 3 gives TypeNo 4. When no source curve
            ' row matches, the function returns False and TypeNo is forced to 4, even though the
            ' fallback curve it returned carries type 2.
            If GetLinkRegulationCurve(FunctionID, dt, h, Q, curve_type, strDESC) = True Then
                'table type number (1-Lookup table, 2-Volume table, 3-Q/H relations, 4-Control table for weirs, 5-Control table for pumps)
                If curve_type = 2 Then
                    row.Item("TypeNo") = 5
                ElseIf curve_type = 3 Then
                    row.Item("TypeNo") = 4
                End If
            Else
                row.Item("TypeNo") = 4
            End If
            row.Item("Description") = strDESC
            ' h and Q stay Nothing only when GetLinkRegulationCurve failed with an exception. In
            ' that case the header keeps its new TypeNo and Description, and the existing point
            ' rows are left untouched.
            If h Is Nothing OrElse Q Is Nothing Then Exit Sub


            Dim rowsTD() As DataRow
            ' Existing point rows are marked Deleted rather than removed, so the adapter's Update
            ' later deletes them in the database before the new rows below are inserted.
            rowsTD = sDTTabD.Select(String.Format("TabID='{0}'", FunctionID))
            Dim i As Integer = rowsTD.Length
            Dim io As Integer = 0
            If i > 0 Then
                i = i - 1
                For io = 0 To i
                    rowsTD(io).Delete()
                Next
            End If

            ' One point row is added per element of h. Q is indexed the same way, so it must have
            ' at least as many elements as h.
            i = h.Length - 1
            For io = 0 To i
                Dim rowTD As DataRow
                rowTD = sDTTabD.NewRow
                ' OBJECTID is recomputed for each row. Each new row is added before the next
                ' iteration, so the IDs increase one by one, for example 12, 13, 14.
                If IsDBNull(sDTTabD.Compute("MAX(OBJECTID)", "")) Then
                    rowTD.Item("OBJECTID") = 1
                Else
                    rowTD.Item("OBJECTID") = CInt(sDTTabD.Compute("MAX(OBJECTID)", "")) + 1
                End If
                rowTD.Item("TabID") = FunctionID
                ' Sqn is 1-based and follows the array order. Example: h = {0, 10} and Q = {0, 1}
                ' give Sqn 1 (0, 0) and Sqn 2 (10, 1).
                rowTD.Item("Sqn") = io + 1
                rowTD.Item("Value1") = h(io)
                rowTD.Item("Value2") = Q(io)
                sDTTabD.Rows.Add(rowTD)
            Next

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateLinkRegulationCurveTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the curve named FunctionID among rows of dt with typ 2 or 3. It returns True only
    ''' when such a row is found. The h and Q arrays, curve_type and strDesc are returned through
    ''' ByRef parameters.
    ''' </summary>
    Private Function GetLinkRegulationCurve(ByVal FunctionID As String, _
                                      ByVal dt As DataTable, _
                                      ByRef h() As Double, _
                                      ByRef Q() As Double, _
                                      ByRef curve_type As Integer, _
                                      ByRef strDesc As String) As Boolean
        GetLinkRegulationCurve = False
        Try
            Dim rows() As DataRow
            ' Only the first matching row is used when several rows share the name.
            rows = dt.Select(String.Format("nazev='{0}' and (typ=2 or typ=3)", FunctionID))

            If rows.Length > 0 Then
                Dim buffer As Byte() = CType(rows(0).Item("h1"), Byte())
                ' The h1 column must hold a byte array. Note that Q is passed before h when the
                ' two arrays are filled from that blob.
                GetWKBObjectFromByteArray(Q, h, buffer)
                curve_type = CInt(rows(0).Item("typ"))
                If Not rows(0).Item("poznamka").GetType Is GetType(System.DBNull) Then
                    strDesc = rows(0).Item("poznamka").ToString
                Else
                    strDesc = "Data from BraraRex"
                End If
                GetLinkRegulationCurve = True
            Else
                ' With no matching source row, a two-point fallback curve is returned: h 0 and 10,
                ' Q 0 and 1, with type 2. The function still returns False.
                curve_type = 2
                ReDim h(1)
                h(0) = 0
                h(1) = 10
                ReDim Q(1)
                Q(0) = 0
                Q(1) = 1
                strDesc = "BraraRex: (Q=1)/(dH=10)"
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetPumpCurve", ex, "")
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Removes a link together with its dependents: the ms_Tab header, the ms_TabD points for its
    ''' function ID, its spatial index row, and finally the link row itself. All of them are only
    ''' marked Deleted, so the changes reach the database when the caller runs the adapters' Update.
    ''' </summary>
    Private Sub DeleteLink(ByVal usek As TypeLib.IFeature, _
                           ByRef row As DataRow, _
                           ByRef sDTLinkShapeIndex As DataTable, _
                           ByRef sDTTab As DataTable, _
                           ByRef sDTTabD As DataTable)
        Try
            Dim rowsTD() As DataRow
            Dim strFID As String = GetLinRegulationFunctionID(usek.sellaTiaID)
            ' The curve rows are removed only when a function ID exists for the feature. The shape
            ' index and link row are removed in every case.
            If strFID.Length > 0 Then
                'smazání LinkRegulationCurve
                rowsTD = sDTTab.Select(String.Format("MUID='{0}'", strFID))
                If rowsTD.Length > 0 Then
                    rowsTD(0).Delete()
                End If
                rowsTD = sDTTabD.Select(String.Format("TabID='{0}'", strFID))
                If rowsTD.Length > 0 Then
                    Dim i As Integer = rowsTD.Length - 1
                    For io As Integer = 0 To i
                        rowsTD(io).Delete()
                    Next
                End If
            End If
            'smazání LinkShapeIndex
            rowsTD = sDTLinkShapeIndex.Select(String.Format("IndexedObjectId={0}", row.Item("OBJECTID")))
            ' The index row is found through the link row's OBJECTID, so that value has to be read
            ' before row.Delete(). Reading fields of a deleted row throws.
            If rowsTD.Length > 0 Then
                rowsTD(0).Delete()
            End If
            'smazání řádku
            row.Delete()

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteLink", ex, "")
        End Try
    End Sub

#End Region

#Region "PUMP"

    ''' <summary>
    ''' Exports all pumps to msm_Pump and its side tables through the open connection dbCon, then
    ''' saves each table back with its adapter. sOptionalAttributes is passed on unchanged to every
    ''' insert and update.
    ''' </summary>
    Private Sub SavePumpTable(ByVal dbCon As OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, System.Data.DataColumn))
        Try
            ' Only features with ENABLED=True are exported. Disabled ones are used only for
            ' deletion during synchronization.
            Dim sListPump As List(Of TypeLib.IFeature) = unEdService.Table("k_cerpadlo").SelectFeatures("ENABLED=True")
            If Not sListPump Is Nothing Then
                ' With no enabled pumps and synchronization off, nothing is loaded or saved. With
                ' synchronization on, the tables are still processed so that deletions take
                ' effect.
                If sListPump.Count > 0 OrElse boolSynchronization Then
                    ' The grid size is read once for msm_Pump and reused for every shape index row
                    ' written in this run.
                    Dim sIndexGridData As Double = GetSpatialIndexGridSize(dbCon, "msm_Pump")
                    Dim sTableStructData As TypeLib.IFeatureTable = unEdService.Table("c_data")
                    'msm_Pump
                    Dim sDTPump As DataTable = Nothing
                    Dim sDAPump As OleDbDataAdapter = Nothing
                    ' Each GetDataTableAdapter call fills a DataTable and its adapter as a pair.
                    ' The same adapter must later save the same table.
                    GetDataTableAdapter(dbCon, "SELECT * FROM msm_Pump order by OBJECTID", sDTPump, sDAPump)
                    'msm_Pump_SHAPE_Index
                    Dim sDTPumpShapeIndex As DataTable = Nothing
                    Dim sDAPumpShapeIndex As OleDbDataAdapter = Nothing
                    GetDataTableAdapter(dbCon, "SELECT * FROM msm_Pump_SHAPE_Index order by IndexedObjectId", sDTPumpShapeIndex, sDAPumpShapeIndex)
                    'ms_Tab-LinkRegulationCurves
                    Dim sDTTab As DataTable = Nothing
                    Dim sDATab As OleDbDataAdapter = Nothing
                    GetDataTableAdapter(dbCon, "SELECT * FROM ms_Tab order by MUID", sDTTab, sDATab)
                    'ms_TabD-LinkRegulationCurves
                    Dim sDTTabD As DataTable = Nothing
                    Dim sDATabD As OleDbDataAdapter = Nothing
                    GetDataTableAdapter(dbCon, "SELECT * FROM ms_TabD order by TabID, Sqn", sDTTabD, sDATabD)
                    Dim rows() As DataRow

                    'Synchronizace (smazání požadovaných a neexistujících v unEd)
                    If boolSynchronization Then
                        ' Synchronization deletes the target rows of pumps whose MUID matches a
                        ' disabled feature's sellaTiaID. Rows with no matching feature are not
                        ' touched here.
                        Dim sListPid As List(Of IFeature) = unEdService.Table("k_cerpadlo").SelectFeatures("ENABLED=False")
                        If Not sListPid Is Nothing Then
                            If sListPid.Count > 0 Then
                                For Each iPid As IFeature In sListPid
                                    rows = sDTPump.Select(String.Format("MUID='{0}'", iPid.sellaTiaID))
                                    If rows.Length > 0 Then
                                        DeletePump(iPid, rows(0), sDTPumpShapeIndex, sDTTab, sDTTabD)
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' When there are no enabled pumps, itm is -1 and the loop does not run.
                    Dim itm As Integer = sListPump.Count - 1
                    Dim curPos As Integer = 0
                    unEdService.ProgressValue(curPos)
                    For idxP As Integer = 0 To itm
                        ' Progress is reported as a whole percent and only when that percent
                        ' changes. Example: with 250 pumps, idxP 125 reports CInt(100 * 125 / 250)
                        ' = 50.
                        If CInt(100 * idxP / (itm + 1)) <> curPos Then
                            curPos = CInt(100 * idxP / (itm + 1))
                            unEdService.ProgressValue(curPos)
                        End If
                        ' Pumps are matched to existing rows by MUID = sellaTiaID. A match is
                        ' updated in place, and otherwise a new row is inserted.
                        rows = sDTPump.Select(String.Format("MUID='{0}'", sListPump.Item(idxP).sellaTiaID))
                        If rows.Length > 0 Then
                            UpdatePump(sListPump.Item(idxP), sTableStructData, sIndexGridData, rows(0), sDTPumpShapeIndex, sDTTab, sDTTabD, sDTPump.Columns.Contains("FROMNODE"), sDTPump.Columns.Contains("TONODE"), sOptionalAttributes)
                        Else
                            InsertNewPump(sListPump.Item(idxP), sTableStructData, sIndexGridData, sDTPump, sDTPumpShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)
                        End If
                    Next

                    ' Each table is saved in its own Try, so a failure in one table is logged
                    ' under its name and does not stop the others. AcceptChanges follows only a
                    ' successful Update.
                    Try
                        sDAPump.Update(sDTPump)
                        sDTPump.AcceptChanges()
                    Catch ex As Exception
                        GlobalWriteError("unEdExportMikeUrban:SavePumpTable", ex, "msm_Pump")
                    End Try
                    Try
                        sDAPumpShapeIndex.Update(sDTPumpShapeIndex)
                        sDTPumpShapeIndex.AcceptChanges()
                    Catch ex As Exception
                        GlobalWriteError("unEdExportMikeUrban:SavePumpTable", ex, "msm_Pump_SHAPE_Index")
                    End Try
                    Try
                        sDATab.Update(sDTTab)
                        sDTTab.AcceptChanges()
                    Catch ex As Exception
                        GlobalWriteError("unEdExportMikeUrban:SavePumpTable", ex, "ms_Tab")
                    End Try
                    Try
                        sDATabD.Update(sDTTabD)
                        sDTTabD.AcceptChanges()
                    Catch ex As Exception
                        GlobalWriteError("unEdExportMikeUrban:SavePumpTable", ex, "ms_TabD")
                    End Try

                    ' Tables and adapters are disposed only on the normal path. An exception
                    ' earlier in the block skips this cleanup.
                    sDTPump.Dispose()
                    sDTPump = Nothing
                    sDAPump.Dispose()
                    sDAPump = Nothing
                    sDTPumpShapeIndex.Dispose()
                    sDTPumpShapeIndex = Nothing
                    sDAPumpShapeIndex.Dispose()
                    sDAPumpShapeIndex = Nothing
                    sDTTab.Dispose()
                    sDTTab = Nothing
                    sDATab.Dispose()
                    sDATab = Nothing
                    sDTTabD.Dispose()
                    sDTTabD = Nothing
                    sDATabD.Dispose()
                    sDATabD = Nothing
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SavePumpTable", ex, "")
        End Try
    End Sub

#Region "PUMP"

    ''' <summary>
    ''' Creates a new msm_Pump row for k_cerpadlo with the next OBJECTID and its MUID, fills it
    ''' through UpdatePump, and only then adds it to sDTPump.
    ''' </summary>
    Private Sub InsertNewPump(ByVal k_cerpadlo As TypeLib.IFeature, _
                                    ByVal sTableStructData As TypeLib.IFeatureTable, _
                                    ByVal idxGridSize As Double, _
                                    ByRef sDTPump As DataTable, _
                                    ByRef sDTPumpShapeIndex As DataTable, _
                                    ByRef sDTTab As DataTable, _
                                    ByRef sDTTabD As DataTable, _
                                    ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim idn As Integer = 1
            'výpočet objectid
            Dim rowNew As DataRow
            rowNew = sDTPump.NewRow
            ' On an empty table Compute returns DBNull and idn keeps its starting value 1.
            ' Otherwise idn is MAX + 1.
            If Not IsDBNull(sDTPump.Compute("MAX(OBJECTID)", "")) Then
                idn = CInt(sDTPump.Compute("MAX(OBJECTID)", "")) + 1
            End If
            rowNew.Item("OBJECTID") = idn

            rowNew.Item("MUID") = k_cerpadlo.sellaTiaID

            ' OBJECTID is set before UpdatePump because UpdatePump keys the spatial index row on
            ' it.
            UpdatePump(k_cerpadlo, sTableStructData, idxGridSize, rowNew, sDTPumpShapeIndex, sDTTab, sDTTabD, sDTPump.Columns.Contains("FROMNODE"), sDTPump.Columns.Contains("TONODE"), sOptionalAttributes)

            ' The row is added after it is filled, so the next insert's MAX(OBJECTID) already
            ' includes it.
            sDTPump.Rows.Add(rowNew)

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewPump", ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Fills a pump row from k_cerpadlo with the same conventions as UpdateLink: null fields mostly
    ''' leave values unchanged, -1 codes become DBNull, and optional attributes, node IDs and the
    ''' shape follow the same rules. Pump-specific fields are the start and stop levels, the
    ''' capacity type, the Q/H curve set and the duty point.
    ''' </summary>
    Private Sub UpdatePump(ByVal k_cerpadlo As TypeLib.IFeature, _
                           ByVal sTableStructData As TypeLib.IFeatureTable, _
                           ByVal idxGridSize As Double, _
                           ByRef row As DataRow, _
                           ByRef sDTPumpShapeIndex As DataTable, _
                           ByRef sDTTab As DataTable, _
                           ByRef sDTTabD As DataTable, _
                           ByVal UpdateFromNode As Boolean, _
                           ByVal UpdateToNode As Boolean, _
                           ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim i_typ As Integer = 0
            'c_system_odvodneni
            If k_cerpadlo.DataRow.Item("c_system_odvodneni").GetType Is GetType(System.DBNull) = False Then
                i_typ = Convert.ToInt32(k_cerpadlo.DataRow.Item("c_system_odvodneni"))
                If Not i_typ = -1 Then
                    row("NetTypeNo") = i_typ
                Else
                    row("NetTypeNo") = System.DBNull.Value
                End If
            Else

                row("NetTypeNo") = System.DBNull.Value
            End If
            'zap_hladina, vyp_hladina
            If k_cerpadlo.DataRow.Item("zap_hladina").GetType Is GetType(System.DBNull) = False Then
                row.Item("StartLevel") = k_cerpadlo.DataRow.Item("zap_hladina")
            End If
            If k_cerpadlo.DataRow.Item("vyp_hladina").GetType Is GetType(System.DBNull) = False Then
                row.Item("StopLevel") = k_cerpadlo.DataRow.Item("vyp_hladina")
            End If

            'c_vypocet_typ 
            If Not k_cerpadlo.DataRow.Item("c_vypocet_typ").GetType Is GetType(System.DBNull) Then
                ' Maps the source calculation type to CapTypeNo: 2 gives 3, 3 gives 2, and 4 gives
                ' 1. Any other value leaves CapTypeNo unchanged.
                i_typ = CInt(k_cerpadlo.DataRow.Item("c_vypocet_typ"))
                If i_typ = 2 Then
                    'Constant volume outflow Q [l/s]
                    row("CapTypeNo") = 3
                ElseIf i_typ = 3 Then
                    'Volume controlled Vi [m3]/Vo [l/s]
                    row("CapTypeNo") = 2
                ElseIf i_typ = 4 Then
                    'Pumping capacity as function of water head H/Q [l/s]
                    row("CapTypeNo") = 1
                End If
            End If
            'c_qh_nazev
            If Not k_cerpadlo.DataRow.Item("c_qh_nazev").GetType Is GetType(System.DBNull) Then
                ' The curve set ID is written only when curve export is enabled. UpdatePumpCurve
                ' runs first, so the curve tables are updated before the row refers to c_qh_nazev.
                If ExpSynch_PumpCurve = True Then
                    UpdatePumpCurve(k_cerpadlo, sTableStructData.DataTable, sDTTab, sDTTabD)
                    row("QmaxSetID") = k_cerpadlo.DataRow.Item("c_qh_nazev")
                End If
            End If
            'q_konst
            If Not k_cerpadlo.DataRow.Item("q_konst").GetType Is GetType(System.DBNull) Then
                ' DutyPoint receives q_konst whenever it is set, whatever the capacity type.
                row("DutyPoint") = k_cerpadlo.DataRow.Item("q_konst")
            End If
            'popis
            If k_cerpadlo.DataRow.Item("poznamka").GetType IsNot GetType(System.DBNull) Then
                row("Description") = k_cerpadlo.DataRow.Item("poznamka").ToString.Trim
            End If

            'optional attributes
            If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                ' The optional-attribute copy repeats UpdateLink's rules: trimmed text for String
                ' columns, -1/null to DBNull for keys ending in "_S", and DefaultValue for other
                ' nulls.
                For Each spair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    'pokud existuje pool atribut
                    If k_cerpadlo.Parent.DataTable.Columns.Contains(spair.Key) Then
                        'pokud existuje target feature column
                        If row.Table.Columns.Contains(spair.Key) Then
                            If spair.Value.DataType Is GetType(String) Then
                                row.Item(spair.Key) = k_cerpadlo.DataRow.Item(spair.Key).ToString.Trim()
                            ElseIf spair.Key.Substring(spair.Key.Length - 2, 2).Equals("_S") Then
                                If k_cerpadlo.DataRow.Item(spair.Key).GetType IsNot GetType(System.DBNull) Then
                                    i_typ = Convert.ToInt32(k_cerpadlo.DataRow.Item(spair.Key))
                                    If Not i_typ = -1 Then
                                        row.Item(spair.Key) = i_typ
                                    Else
                                        row.Item(spair.Key) = System.DBNull.Value
                                    End If
                                Else
                                    row.Item(spair.Key) = System.DBNull.Value
                                End If
                            Else
                                If Not TypeOf (k_cerpadlo.DataRow.Item(spair.Key)) Is System.DBNull Then
                                    row.Item(spair.Key) = k_cerpadlo.DataRow.Item(spair.Key)
                                Else
                                    row.Item(spair.Key) = spair.Value.DefaultValue
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' FROMNODE and TONODE are written only when the caller found the column and the
            ' connection's FeatureID is non-empty.
            If UpdateFromNode Then
                If Not k_cerpadlo.FromConnection Is Nothing Then
                    If k_cerpadlo.FromConnection.FeatureID.Length > 0 Then
                        row.Item("FROMNODE") = k_cerpadlo.FromConnection.FeatureID
                    End If
                End If
            End If

            If UpdateToNode Then
                If Not k_cerpadlo.ToConnection Is Nothing Then
                    If k_cerpadlo.ToConnection.FeatureID.Length > 0 Then
                        row.Item("TONODE") = k_cerpadlo.ToConnection.FeatureID
                    End If
                End If
            End If


            If ExpSynch_PumpTopo Then
                ' The pump shape uses the same buffer layout as links: a 48-byte header plus 16
                ' bytes per vertex, written at the shared offset i.
                Dim i As Integer = 0
                'popis vrcholů
                Dim bytes(48 + k_cerpadlo.GraphicObject.Vertexes.Count * 2 * 8 - 1) As Byte
                SetIntegerToByteArray(3, i, bytes)
                'bounding box
                SetDoubleToByteArray(k_cerpadlo.GraphicObject.Extends.Xmin, i, bytes)
                SetDoubleToByteArray(k_cerpadlo.GraphicObject.Extends.Ymin, i, bytes)
                SetDoubleToByteArray(k_cerpadlo.GraphicObject.Extends.Xmax, i, bytes)
                SetDoubleToByteArray(k_cerpadlo.GraphicObject.Extends.Ymax, i, bytes)
                SetIntegerToByteArray(1, i, bytes)
                SetIntegerToByteArray(k_cerpadlo.GraphicObject.Vertexes.Count, i, bytes)
                SetIntegerToByteArray(0, i, bytes)

                For idx As Integer = 0 To k_cerpadlo.GraphicObject.Vertexes.Count - 1
                    SetDoubleToByteArray(k_cerpadlo.GraphicObject.Vertexes.Item(idx).X, i, bytes)
                    SetDoubleToByteArray(k_cerpadlo.GraphicObject.Vertexes.Item(idx).Y, i, bytes)
                Next
                row.Item("SHAPE") = bytes
                Dim dbLen As Double = LengthOfPolyline(k_cerpadlo.GraphicObject.Vertexes)
                row.Item("SHAPE_Length") = dbLen

                Dim rowObjectIDTable() As DataRow
                ' The spatial index row is keyed by this row's OBJECTID. An existing index row is
                ' refreshed, and otherwise a new one is filled and then added.
                rowObjectIDTable = sDTPumpShapeIndex.Select(String.Format("IndexedObjectId={0}", row.Item("OBJECTID")))
                If rowObjectIDTable.Length > 0 Then
                    UpdateLineObjectShapeIndexTable(k_cerpadlo, idxGridSize, rowObjectIDTable(0))
                Else
                    Dim rowNewObjectTable As DataRow = sDTPumpShapeIndex.NewRow
                    rowNewObjectTable.Item("IndexedObjectId") = row.Item("OBJECTID")
                    UpdateLineObjectShapeIndexTable(k_cerpadlo, idxGridSize, rowNewObjectTable)
                    sDTPumpShapeIndex.Rows.Add(rowNewObjectTable)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdatePump", ex, "")
        End Try
    End Sub


#End Region


#End Region

End Module
