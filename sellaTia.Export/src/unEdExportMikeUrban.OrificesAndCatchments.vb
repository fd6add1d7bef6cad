' Copies orifice features ("k_otvor") and catchment features ("povodi") from the editing service
' into database tables, which are read and written through OleDb adapters. Each Save routine loads
' its tables into DataTables. When synchronization is on, it marks rows for disabled features as
' deleted. It then walks the enabled features, updating the row whose MUID matches the feature's
' sellaTiaID or inserting a new row. Insert routines take the next OBJECTID, fill the row through
' the matching Update routine and then attach it. Changes are written back table by table at the
' end, and every routine logs its own exceptions through GlobalWriteError instead of rethrowing.
Imports sellaTia.TypeLib
Imports System.Data.OleDb

Partial Module unEdExportMikeUrban

#Region "Orifice"

    ''' <summary>
    ''' Loads msm_Orifice, its shape index, ms_Tab and ms_TabD as adapter-backed DataTables, changes
    ''' them in memory, then pushes each one back with its own adapter; sOptionalAttributes names
    ''' extra columns that UpdateOrifice copies for each feature.
    ''' </summary>
    Private Sub SaveOrificeTable(ByVal dbCon As OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try

            ' Only features with ENABLED=True are exported here; disabled ones are fetched
            ' separately below, and only when synchronizing.
            Dim Orifice As List(Of IFeature) = unEdExportMain.unEdService.Table("k_otvor").SelectFeatures("ENABLED=True")
            ' An empty list is still processed in synchronization mode, so rows for disabled
            ' features can be removed even when no enabled orifice remains; with zero enabled
            ' features the update loop runs from 0 to -1 and does nothing.
            If Orifice IsNot Nothing AndAlso (Orifice.Count > 0 OrElse boolSynchronization) Then
                ' Read once and passed to every update, so all shape index rows written in this
                ' call use the same grid size.
                Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "msm_Orifice")
                Dim TabStructData As IFeatureTable = unEdExportMain.unEdService.Table("c_data")

                Dim dtOrifice As DataTable = Nothing
                Dim daOrifice As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_Orifice order by OBJECTID", dtOrifice, daOrifice)

                Dim dtOrificeShapeIndex As DataTable = Nothing
                Dim daOrificeShapeIndex As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_Orifice_SHAPE_Index order by IndexedObjectId", dtOrificeShapeIndex, daOrificeShapeIndex)

                Dim dtProfil As DataTable = Nothing
                Dim daProfil As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_Tab order by MUID", dtProfil, daProfil)

                Dim dtProfilD As DataTable = Nothing
                Dim daProfilD As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_TabD order by TabID, Sqn", dtProfilD, daProfilD)

                ' Deletions are marked before the update loop, and DataTable.Select returns only
                ' current rows, so a row deleted here is not found again by the MUID lookups that
                ' follow.
                If boolSynchronization Then
                    'smazani podoveho objektu
                    Dim DeletedOrifice As List(Of IFeature) = unEdExportMain.unEdService.Table("k_otvor").SelectFeatures("ENABLED=False")
                    If DeletedOrifice IsNot Nothing AndAlso DeletedOrifice.Count > 0 Then
                        For i As Integer = 0 To DeletedOrifice.Count - 1
                            ' Only the first row with a matching MUID is passed on; a disabled
                            ' feature that never had a row needs no deletion.
                            Dim Orifice_rows() As DataRow = dtOrifice.Select(String.Format("MUID='{0}'", DeletedOrifice.Item(i).sellaTiaID))
                            If Orifice_rows.Length > 0 Then
                                DeleteOrifice(DeletedOrifice.Item(i), Orifice_rows(0), dtOrificeShapeIndex)
                            End If
                        Next i
                    End If
                End If

                ' Upper bound of the loop below; the percentage divides by Orifice_rows_cnt + 1,
                ' the feature count.
                Dim Orifice_rows_cnt As Integer = Orifice.Count - 1
                Dim last_per As Integer = 0
                unEdExportMain.unEdService.ProgressValue(last_per)
                For i As Integer = 0 To Orifice_rows_cnt
                    ' With 200 features, i = 50 gives CInt(100 * 50 / 200) = 25; ProgressValue is
                    ' called only when this rounded value differs from the last one sent, so there
                    ' is about one call per percent, not one per feature.
                    If CInt(100 * i / (Orifice_rows_cnt + 1)) <> last_per Then
                        last_per = CInt(100 * i / (Orifice_rows_cnt + 1))
                        unEdExportMain.unEdService.ProgressValue(last_per)
                    End If
                    ' The feature's sellaTiaID is matched against MUID, which is the key tying a
                    ' database row to its feature.
                    Dim Orifice_rows() As DataRow = dtOrifice.Select(String.Format("MUID='{0}'", Orifice.Item(i).sellaTiaID))
                    If Orifice_rows.Length > 0 Then
                        ' FROMNODE and TONODE are written only when those columns exist in the
                        ' loaded table, so the same code works against tables with or without
                        ' them.
                        UpdateOrifice(Orifice.Item(i), TabStructData, idxGridSize, Orifice_rows(0), dtOrificeShapeIndex, dtOrifice.Columns.Contains("FROMNODE"), dtOrifice.Columns.Contains("TONODE"), sOptionalAttributes)
                    Else
                        ' A feature with no row of that MUID gets a new row, which is appended to
                        ' dtOrifice and written by the adapter's Update below.
                        InsertNewOrifice(Orifice.Item(i), TabStructData, idxGridSize, dtOrifice, dtOrificeShapeIndex, sOptionalAttributes)
                    End If
                Next i

                ' Each table is written on its own. A failed Update is logged,
                ' and AcceptChanges runs only after a successful one, so one failing table does not
                ' stop the others.
                Try
                    daOrifice.Update(dtOrifice)
                    dtOrifice.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveOrificeTable", ex, "")
                End Try

                Try
                    daOrificeShapeIndex.Update(dtOrificeShapeIndex)
                    dtOrificeShapeIndex.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveOrificeTable", ex, "")
                End Try

                Try
                    daProfil.Update(dtProfil)
                    dtProfil.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveOrificeTable", ex, "")
                End Try

                Try
                    daProfilD.Update(dtProfilD)
                    dtProfilD.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveOrificeTable", ex, "")
                End Try

                ' These disposals run only when no exception has reached the outer Catch; on that
                ' path the tables and adapters are not disposed here.
                dtOrifice.Dispose()
                dtOrifice = Nothing

                daOrifice.Dispose()
                daOrifice = Nothing

                dtOrificeShapeIndex.Dispose()
                dtOrificeShapeIndex = Nothing

                daOrificeShapeIndex.Dispose()
                daOrificeShapeIndex = Nothing

                dtProfil.Dispose()
                dtProfil = Nothing

                daProfil.Dispose()
                daProfil = Nothing

                dtProfilD.Dispose()
                dtProfilD = Nothing

                daProfilD.Dispose()
                daProfilD = Nothing
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveOrificeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new msm_Orifice row for a feature that has none. The OBJECTID is one more than the
    ''' highest already present, or 1 for an empty table or an all-null column: with existing IDs 3,
    ''' 7 and 12 the new row gets 13, and since the row is added before the next feature is handled,
    ''' the next insert takes 14.
    ''' </summary>
    Private Sub InsertNewOrifice(ByVal k_otvor As IFeature, ByVal sTableStructData As IFeatureTable, ByVal idxGridSize As Double, ByRef sDTOrifice As DataTable, ByRef sDTOrificeShapeIndex As DataTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim ID As Integer = 1
            Dim row As DataRow = sDTOrifice.NewRow
            If sDTOrifice.Rows.Count > 0 Then
                Dim maxID As Object = sDTOrifice.Compute("MAX(OBJECTID)", "")
                If maxID IsNot DBNull.Value Then
                    ID = CInt(maxID) + 1
                End If
            End If
            ' OBJECTID must be set before UpdateOrifice runs, because it uses this value as
            ' IndexedObjectId when it finds or creates the shape index row.
            row.Item("OBJECTID") = ID
            row.Item("MUID") = k_otvor.sellaTiaID

            UpdateOrifice(k_otvor, sTableStructData, idxGridSize, row, sDTOrificeShapeIndex, sDTOrifice.Columns.Contains("FROMNODE"), sDTOrifice.Columns.Contains("TONODE"), sOptionalAttributes)

            ' The row is attached only after it has been filled. UpdateOrifice logs its own
            ' exceptions rather than rethrowing, so the row is added even if filling stopped
            ' partway.
            sDTOrifice.Rows.Add(row)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:InsertNewOrifice", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies attributes, optional columns, end node IDs and, when ExpSynch_WeirTopo is set, the
    ''' packed shape and its index row from one feature onto an orifice row. It serves both rows
    ''' found by MUID and detached rows from InsertNewOrifice. Optional columns are checked against
    ''' row.Table, so the row must come from the orifice table.
    ''' </summary>
    Private Sub UpdateOrifice(ByVal k_otvor As IFeature, ByVal sTableStructData As IFeatureTable, ByVal idxGridSize As Double, ByRef row As DataRow, ByRef sDTOrificeShapeIndex As DataTable, ByVal UpdateFromNode As Boolean, ByVal UpdateToNode As Boolean, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim vl As Integer
            'SystemType
            vl = 0
            ' A null source value and the value -1 both clear NetTypeNo: a source value of 2 is
            ' written as 2, while -1 is written as DBNull.
            If k_otvor.DataRow("c_system_odvodneni").GetType IsNot GetType(DBNull) Then
                vl = Convert.ToInt32(k_otvor.DataRow("c_system_odvodneni"))
                If vl <> -1 Then
                    row.Item("NetTypeNo") = vl
                Else
                    row.Item("NetTypeNo") = DBNull.Value
                End If
            Else
                row.Item("NetTypeNo") = DBNull.Value
            End If

            Dim profil_typ As Integer
            ' Profile type maps to TypeNo as follows: 0 gives 2 and also copies the profile name
            ' into CrsID, 1 gives 1, and 4 or any other value gives 3. A null profile type leaves
            ' TypeNo and CrsID as the row already had them.
            If k_otvor.DataRow("c_profil_typ").GetType IsNot GetType(DBNull) Then
                profil_typ = CInt(k_otvor.DataRow("c_profil_typ"))
                If profil_typ = 0 Then 'obdelnik
                    row.Item("TypeNo") = 2
                    If k_otvor.DataRow("c_profil_nazev").GetType IsNot GetType(DBNull) Then
                        row.Item("CrsID") = k_otvor.DataRow("c_profil_nazev")
                    End If
                ElseIf profil_typ = 1 Then 'kruh
                    row.Item("TypeNo") = 1
                ElseIf profil_typ = 4 Then 'lichobezky
                    row.Item("TypeNo") = 3
                Else
                    row.Item("TypeNo") = 3
                End If
            End If

            ' Each value is copied only when the source is non-null, so a null in the feature
            ' keeps whatever an existing row already holds rather than clearing it.
            If k_otvor.DataRow("sirka").GetType IsNot GetType(DBNull) Then
                row.Item("Width") = k_otvor.DataRow("sirka")
            End If
            If k_otvor.DataRow("vyska").GetType IsNot GetType(DBNull) Then
                ' The same source height fills both Height and Diameter, whatever the profile
                ' type.
                row.Item("Height") = k_otvor.DataRow("vyska")
                row.Item("Diameter") = k_otvor.DataRow("vyska")
            End If
            If k_otvor.DataRow("uroven_hrany").GetType IsNot GetType(DBNull) Then
                row.Item("Invertlevel") = k_otvor.DataRow("uroven_hrany")
            End If
            If k_otvor.DataRow("vypocet_hodnota").GetType IsNot GetType(DBNull) Then
                row.Item("DischargeCoeff") = k_otvor.DataRow("vypocet_hodnota")
            End If
            If k_otvor.DataRow("poznamka").GetType IsNot GetType(DBNull) Then
                row.Item("Description") = k_otvor.DataRow("poznamka").ToString.Trim
            End If

            ' An optional column is copied only when it exists both in the feature's source table
            ' and in the target row's table; the dictionary's DataColumn decides how the value is
            ' converted.
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                For Each att As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    If k_otvor.Parent.DataTable.Columns.Contains(att.Key) Then
                        If row.Table.Columns.Contains(att.Key) Then
                            ' String-typed entries go through ToString and Trim, so surrounding
                            ' spaces are dropped and the value is stored as text.
                            If att.Value.DataType Is GetType(String) Then
                                row.Item(att.Key) = k_otvor.DataRow(att.Key).ToString.Trim
                            Else
                                'cislo
                                If att.Key.Substring(att.Key.Length - 2, 2).Equals("_S") Then
                                    If k_otvor.DataRow(att.Key).GetType IsNot GetType(DBNull) Then
                                        vl = Convert.ToInt32(k_otvor.DataRow(att.Key))
                                        If vl <> -1 Then
                                            row.Item(att.Key) = vl
                                        Else
                                            row.Item(att.Key) = DBNull.Value
                                        End If
                                    Else
                                        row.Item(att.Key) = DBNull.Value
                                    End If
                                Else
                                    If TypeOf k_otvor.DataRow(att.Key) IsNot DBNull Then
                                        row.Item(att.Key) = k_otvor.DataRow(att.Key)
                                    Else
                                        ' For other numeric columns, a null source takes the
                                        ' DefaultValue of the dictionary's DataColumn, not the
                                        ' target table's own column default.
                                        row.Item(att.Key) = att.Value.DefaultValue
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' An end node is written only when the caller found the column and the connection
            ' carries a non-empty FeatureID; otherwise any existing value in the row is kept.
            If UpdateFromNode AndAlso k_otvor.FromConnection IsNot Nothing AndAlso k_otvor.FromConnection.FeatureID.Length > 0 Then
                row.Item("FROMNODE") = k_otvor.FromConnection.FeatureID
            End If

            If UpdateToNode AndAlso k_otvor.ToConnection IsNot Nothing AndAlso k_otvor.ToConnection.FeatureID.Length > 0 Then
                row.Item("TONODE") = k_otvor.ToConnection.FeatureID
            End If

            If ExpSynch_WeirTopo Then
                Dim IndexData As Integer = 0
                ' The upper bound is 47 + 16 per vertex, giving 48 + 16n bytes, so two vertices
                ' need 80. Into this go, in order, the integer 3, the extent as Xmin, Ymin, Xmax
                ' and Ymax, the integers 1, the vertex count and 0, and then each X, Y pair as
                ' doubles.
                Dim bytes(47 + k_otvor.GraphicObject.Vertexes.Count * 2 * 8) As Byte
                ' IndexData starts at 0, and the order of the Set calls below is the byte layout
                ' of SHAPE; reordering them changes the stored geometry.
                SetIntegerToByteArray(3, IndexData, bytes)
                SetDoubleToByteArray(k_otvor.GraphicObject.Extends.Xmin, IndexData, bytes)
                SetDoubleToByteArray(k_otvor.GraphicObject.Extends.Ymin, IndexData, bytes)
                SetDoubleToByteArray(k_otvor.GraphicObject.Extends.Xmax, IndexData, bytes)
                SetDoubleToByteArray(k_otvor.GraphicObject.Extends.Ymax, IndexData, bytes)
                SetIntegerToByteArray(1, IndexData, bytes)

                SetIntegerToByteArray(k_otvor.GraphicObject.Vertexes.Count, IndexData, bytes)
                SetIntegerToByteArray(0, IndexData, bytes)
                For pointi As Integer = 0 To k_otvor.GraphicObject.Vertexes.Count - 1
                    SetDoubleToByteArray(k_otvor.GraphicObject.Vertexes.Item(pointi).X, IndexData, bytes)
                    SetDoubleToByteArray(k_otvor.GraphicObject.Vertexes.Item(pointi).Y, IndexData, bytes)
                Next

                row.Item("SHAPE") = bytes
                ' SHAPE_Length is computed from the same vertex list that was packed into SHAPE,
                ' so the two stay consistent.
                Dim length As Double = unEdExportMain.LengthOfPolyline(k_otvor.GraphicObject.Vertexes)
                row.Item("SHAPE_Length") = length

                ' The shape index is keyed by this row's OBJECTID: an existing index row is
                ' refreshed, otherwise a new one is created, filled and added to the index table.
                Dim rowsList() As DataRow = sDTOrificeShapeIndex.Select(String.Format("IndexedObjectId={0}", row.Item("OBJECTID")))
                If rowsList.Length > 0 Then
                    UpdateLineObjectShapeIndexTable(k_otvor, idxGridSize, rowsList(0))
                Else
                    Dim row2 As DataRow = sDTOrificeShapeIndex.NewRow
                    row2.Item("IndexedObjectId") = row.Item("OBJECTID")
                    UpdateLineObjectShapeIndexTable(k_otvor, idxGridSize, row2)
                    sDTOrificeShapeIndex.Rows.Add(row2)
                End If
            End If

        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:UpdateOrifice", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the orifice's shape index row, found by OBJECTID, and the orifice row itself as
    ''' deleted; the deletions reach the database only when SaveOrificeTable calls the adapters'
    ''' Update.
    ''' </summary>
    Private Sub DeleteOrifice(ByVal objekt_ok As IFeature, ByRef row As DataRow, ByRef sDTOrificeShapeIndex As DataTable)
        Try
            ' The index row is looked up before row.Delete, because a deleted DataRow's current
            ' values can no longer be read.
            Dim rowsList() As DataRow = sDTOrificeShapeIndex.Select(String.Format("IndexedObjectId={0}", row.Item("OBJECTID")))
            If rowsList.Length > 0 Then
                rowsList(0).Delete()
            End If
            row.Delete()
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:DeleteOrifice", ex, "")
        End Try
    End Sub

#End Region

#Region "Catchment"

    ''' <summary>
    ''' Follows the same flow as SaveOrificeTable for catchments. It loads six tables: ms_Catchment
    ''' and its shape index, msm_CatchCon, msm_CatchConLink and its shape index, and msm_HModA. All
    ''' six are passed on to the catchment delete, update and insert routines and saved at the end.
    ''' </summary>
    Private Sub SaveCatchmentTable(ByVal dbCon As OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim Catchment As List(Of IFeature) = unEdExportMain.unEdService.Table("povodi").SelectFeatures("ENABLED=True")
            If Catchment IsNot Nothing AndAlso (Catchment.Count > 0 OrElse boolSynchronization) Then
                Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "ms_Catchment")
                ' Connection links get their own grid size, read for msm_CatchConLink, separate
                ' from the one used for the catchment shape index.
                Dim idxGridSizeConLink As Double = GetSpatialIndexGridSize(dbCon, "msm_CatchConLink")

                Dim dtCatchment As DataTable = Nothing
                Dim daCatchment As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_Catchment order by OBJECTID", dtCatchment, daCatchment)

                Dim dtCatchmentShapeIndex As DataTable = Nothing
                Dim daCatchmentShapeIndex As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_Catchment_SHAPE_Index order by IndexedObjectId", dtCatchmentShapeIndex, daCatchmentShapeIndex)

                Dim dtCatchCon As DataTable = Nothing
                Dim daCatchCon As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_CatchCon order by OBJECTID", dtCatchCon, daCatchCon)

                Dim dtCatchConLink As DataTable = Nothing
                Dim daCatchConLink As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_CatchConLink order by OBJECTID", dtCatchConLink, daCatchConLink)

                Dim dtCatchConLinkShapeIndex As DataTable = Nothing
                Dim daCatchConLinkShapeIndex As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_CatchConLink_SHAPE_Index order by IndexedObjectId", dtCatchConLinkShapeIndex, daCatchConLinkShapeIndex)

                Dim dtHModA As DataTable = Nothing
                Dim daHModA As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM msm_HModA order by OBJECTID", dtHModA, daHModA)

                ' As for orifices, disabled features are handled before any update, and only rows
                ' whose MUID matches a disabled feature are passed to DeleteCatchment.
                If boolSynchronization Then
                    'smazani podoveho objektu
                    Dim DeletedCatchment As List(Of IFeature) = unEdExportMain.unEdService.Table("povodi").SelectFeatures("ENABLED=False")
                    If DeletedCatchment IsNot Nothing AndAlso DeletedCatchment.Count > 0 Then
                        For i As Integer = 0 To DeletedCatchment.Count - 1
                            Dim Catchment_rows() As DataRow = dtCatchment.Select(String.Format("MUID='{0}'", DeletedCatchment.Item(i).sellaTiaID))
                            If Catchment_rows.Length > 0 Then
                                DeleteCatchment(DeletedCatchment.Item(i), Catchment_rows(0), dtCatchmentShapeIndex, dtCatchCon, dtCatchConLink, dtCatchConLinkShapeIndex, dtHModA)
                            End If
                        Next i
                    End If
                End If

                ' Progress uses the same rule as the orifice loop: a new value is sent only when
                ' the rounded percentage changes.
                Dim Catchment_rows_cnt As Integer = Catchment.Count - 1
                Dim last_per As Integer = 0
                unEdExportMain.unEdService.ProgressValue(last_per)
                For i As Integer = 0 To Catchment_rows_cnt
                    If CInt(100 * i / (Catchment_rows_cnt + 1)) <> last_per Then
                        last_per = CInt(100 * i / (Catchment_rows_cnt + 1))
                        unEdExportMain.unEdService.ProgressValue(last_per)
                    End If
                    ' A matched row is updated in place; an unmatched feature gets a new row
                    ' through InsertNewCatchment.
                    Dim Catchment_rows() As DataRow = dtCatchment.Select(String.Format("MUID='{0}'", Catchment.Item(i).sellaTiaID))
                    If Catchment_rows.Length > 0 Then
                        UpdateCatchment(Catchment.Item(i), idxGridSize, idxGridSizeConLink, Catchment_rows(0), dtCatchmentShapeIndex, dtCatchCon, dtCatchConLink, dtCatchConLinkShapeIndex, dtHModA, sOptionalAttributes)
                    Else
                        InsertNewCatchment(Catchment.Item(i), idxGridSize, idxGridSizeConLink, dtCatchment, dtCatchmentShapeIndex, dtCatchCon, dtCatchConLink, dtCatchConLinkShapeIndex, dtHModA, sOptionalAttributes)
                    End If
                Next i

                ' Each table is saved in its own Try, in the order loaded, so one failed Update is
                ' logged without stopping the others, and AcceptChanges follows only a successful
                ' write.
                Try
                    daCatchment.Update(dtCatchment)
                    dtCatchment.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                Try
                    daCatchmentShapeIndex.Update(dtCatchmentShapeIndex)
                    dtCatchmentShapeIndex.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                Try
                    daCatchCon.Update(dtCatchCon)
                    dtCatchCon.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                Try
                    daCatchConLink.Update(dtCatchConLink)
                    dtCatchConLink.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                Try
                    daCatchConLinkShapeIndex.Update(dtCatchConLinkShapeIndex)
                    dtCatchConLinkShapeIndex.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                Try
                    daHModA.Update(dtHModA)
                    dtHModA.AcceptChanges()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
                End Try

                ' As in SaveOrificeTable, disposal happens only when the method gets this far
                ' without an exception reaching the outer Catch.
                dtCatchment.Dispose()
                dtCatchment = Nothing

                daCatchment.Dispose()
                daCatchment = Nothing

                dtCatchmentShapeIndex.Dispose()
                dtCatchmentShapeIndex = Nothing

                daCatchmentShapeIndex.Dispose()
                daCatchmentShapeIndex = Nothing

                dtCatchCon.Dispose()
                dtCatchCon = Nothing

                daCatchCon.Dispose()
                daCatchCon = Nothing

                dtCatchConLink.Dispose()
                dtCatchConLink = Nothing

                daCatchConLink.Dispose()
                daCatchConLink = Nothing

                dtCatchConLinkShapeIndex.Dispose()
                dtCatchConLinkShapeIndex = Nothing

                daCatchConLinkShapeIndex.Dispose()
                daCatchConLinkShapeIndex = Nothing

                dtHModA.Dispose()
                dtHModA = Nothing

                daHModA.Dispose()
                daHModA = Nothing
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:SaveCatchmentTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same OBJECTID rule as InsertNewOrifice, but reads it straight from Compute: on an
    ''' empty table MAX returns DBNull and the ID stays 1. Compute runs twice, once for the null
    ''' test and once to read the value.
    ''' </summary>
    Private Sub InsertNewCatchment(ByVal povodi As IFeature, ByVal idxGridSize As Double, ByVal idxGridSizeConLink As Double, ByRef sDTCatchment As DataTable, ByRef sDTCatchmentShapeIndex As DataTable, ByRef sDTCatchCon As DataTable, ByRef sDTCatchConLink As DataTable, ByRef sDTCatchConLinkShapeIndex As DataTable, ByRef sDTHModA As DataTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim ID As Integer = 1
            Dim row As DataRow = sDTCatchment.NewRow
            If Not IsDBNull(sDTCatchment.Compute("MAX(OBJECTID)", "")) Then
                ID = CInt(sDTCatchment.Compute("MAX(OBJECTID)", "")) + 1
            End If
            ' Set before UpdateCatchment receives the detached row together with the related
            ' tables and both grid sizes.
            row.Item("OBJECTID") = ID
            row.Item("MUID") = povodi.sellaTiaID

            UpdateCatchment(povodi, idxGridSize, idxGridSizeConLink, row, sDTCatchmentShapeIndex, sDTCatchCon, sDTCatchConLink, sDTCatchConLinkShapeIndex, sDTHModA, sOptionalAttributes)

            ' The row is attached only after UpdateCatchment returns, so it joins ms_Catchment
            ' already filled and is written by the adapter's Update in SaveCatchmentTable.
            sDTCatchment.Rows.Add(row)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExportMikeUrban:InsertNewCatchment", ex, "")
        End Try
    End Sub


#End Region

End Module
