Imports sellaTia
Imports unEd.Math
Imports sellaTia.TypeLib
Imports System.Data.OleDb
Partial Module unEdExportMikeUrban
#Region "Export Curve"

#Region "Pump"

    ''' <summary>
    ''' Finds the ms_Tab header whose MUID equals the feature's curve name, or builds a new one, and
    ''' has UpdatePumpCurveTables fill it and rewrite its points. A new header is added to the table
    ''' only after it is filled, so a failure while filling it is logged and leaves no half-built
    ''' row behind.
    ''' </summary>
    Private Sub UpdatePumpCurve(ByVal k_cerpadlo As IFeature, ByVal dt As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable)
        Try
            Dim row As DataRow
            Dim rows() As DataRow
            ' The curve name is inserted between single quotes in a DataTable filter expression,
            ' so the match is an exact string comparison on MUID.
            rows = sDTTab.Select(String.Format("MUID='{0}'", k_cerpadlo.DataRow("c_qh_nazev")))
            If rows.Length > 0 Then
                UpdatePumpCurveTables(k_cerpadlo, dt, rows(0), sDTTabD)
            Else
                row = sDTTab.NewRow
                ' MAX(OBJECTID) is DBNull when the table holds no rows, so the first header gets
                ' 1; otherwise the next id is the current maximum plus 1, e.g. 17 becomes 18.
                If IsDBNull(sDTTab.Compute("MAX(OBJECTID)", "")) Then
                    row("OBJECTID") = 1
                Else
                    row("OBJECTID") = CInt(sDTTab.Compute("MAX(OBJECTID)", "")) + 1
                End If
                row("MUID") = k_cerpadlo.DataRow("c_qh_nazev")
                UpdatePumpCurveTables(k_cerpadlo, dt, row, sDTTabD)
                ' Adding the row after UpdatePumpCurveTables has set TypeNo and Description means
                ' the header enters the table fully populated.
                sDTTab.Rows.Add(row)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdatePumpCurve", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets TypeNo and Description on the header row, then replaces every ms_TabD point of this
    ''' curve with the arrays from GetPumpCurve, numbered from 1 in array order.
    ''' </summary>
    Private Sub UpdatePumpCurveTables(ByVal k_cerpadlo As IFeature, ByVal dt As DataTable, ByRef row As DataRow, ByRef sDTTabD As DataTable)
        Try

            Dim h() As Double = Nothing
            Dim Q() As Double = Nothing
            Dim curve_type As Integer = 0
            Dim strDesc As String = String.Empty

            ' A stored curve of type 2 keeps TypeNo 2 and type 3 maps to TypeNo 1. No other type
            ' can come back, because GetPumpCurve filters on those two values.
            If GetPumpCurve(k_cerpadlo, dt, h, Q, curve_type, strDesc) = True Then

                If curve_type = 2 Then
                    row("TypeNo") = 2
                ElseIf curve_type = 3 Then
                    row("TypeNo") = 1
                End If

            Else
                ' A False result covers both the built-in default curve and a failed read. Both
                ' get TypeNo 2, which matches the curve_type that the default branch sets.
                row("TypeNo") = 2
            End If

            row("Description") = strDesc

            ' The arrays stay Nothing only if GetPumpCurve threw before filling them. In that case
            ' the header keeps its Description, and the existing points are left in place rather
            ' than being deleted.
            If h Is Nothing OrElse Q Is Nothing Then Exit Sub

            'Reset value in table ms_TabD
            Dim rows() As DataRow
            ' Old points are marked for deletion before new ones are added. Delete on a row that
            ' was never saved removes it at once, while a loaded row becomes Deleted and is sent
            ' as a DELETE when the adapter updates.
            rows = sDTTabD.Select(String.Format("TabID='{0}'", k_cerpadlo.DataRow("c_qh_nazev")))
            Dim icount As Integer = rows.Length
            If icount > 0 Then
                icount = icount - 1
                For rowIndex As Integer = 0 To icount
                    rows(rowIndex).Delete()
                Next
            End If

            ' h is filled here, because a failed read returns above before any point is deleted.
            icount = h.Length - 1
            For rowIndex As Integer = 0 To icount
                Dim newRow As DataRow = sDTTabD.NewRow
                ' MAX is recomputed for every point, so each added row raises the maximum and the
                ' ids run consecutively. For example, if the maximum is 40, a 3-point curve gets
                ' ids 41, 42 and 43.
                If IsDBNull(sDTTabD.Compute("MAX(OBJECTID)", "")) Then
                    newRow("OBJECTID") = 1
                Else
                    newRow("OBJECTID") = CInt(sDTTabD.Compute("MAX(OBJECTID)", "")) + 1
                End If
                newRow("TabID") = k_cerpadlo.DataRow("c_qh_nazev")
                ' Sqn is 1-based, so h(0)/Q(0) becomes point 1. Value1 holds the head and Value2
                ' the flow.
                newRow("Sqn") = rowIndex + 1
                newRow("Value1") = h(rowIndex)
                newRow("Value2") = Q(rowIndex)
                sDTTabD.Rows.Add(newRow)
            Next

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdatePumpCurveTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the feature's curve by name among structure rows of type 2 or 3 and decodes its
    ''' points from the binary h1 field. It returns True only when a stored curve was found. When
    ''' none is found, it returns False but still fills a two-point default curve from (0,0) to head
    ''' 10 and flow 1, with a matching description.
    ''' </summary>
    Private Function GetPumpCurve(ByVal k_cerpadlo As IFeature, ByVal dt As DataTable, ByRef h() As Double, ByRef Q() As Double, ByRef curve_type As Integer, ByRef strDesc As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim rows() As DataRow
            'SubClass = 2-Standard curve + 3-Revers standard
            rows = dt.Select(String.Format("nazev='{0}' and (typ=2 or typ=3)", k_cerpadlo.DataRow("c_qh_nazev")))
            ' When several rows match, only the first is used.
            If rows.Length > 0 Then
                ' The h1 field must hold a byte array. Another value type makes the cast throw,
                ' which is logged and leaves the result False.
                Dim pt_byte() As Byte = CType(rows(0)("h1"), Byte())
                Call GetWKBObjectFromByteArray(Q, h, pt_byte)
                curve_type = CInt(rows(0)("typ"))
                If rows(0)("poznamka").GetType IsNot GetType(DBNull) Then
                    strDesc = rows(0)("poznamka").ToString()
                Else
                    strDesc = "Data from BraraRex"
                End If
                ' The result is set last, so an exception anywhere above leaves it False even if
                ' the arrays were already filled.
                result = True
            Else
                curve_type = 2
                ReDim h(1) : h(0) = 0 : h(1) = 10.0
                ReDim Q(1) : Q(0) = 0 : Q(1) = 1.0
                strDesc = "BraraRex: (Q=1)/(dH=10)"
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetPumpCurve", ex, "")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Removes a pump row together with the curve named in its QmaxSetID and its shape index entry.
    ''' Curve rows are removed only when QmaxSetID is not null.
    ''' </summary>
    Private Sub DeletePump(ByVal k_cerpadlo As IFeature, ByRef row As DataRow, ByRef sDTPumpShapeIndex As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable)
        Try

            Dim rows() As DataRow
            ' Both the ms_Tab header and every ms_TabD point that carry the QmaxSetID name are
            ' marked for deletion.
            If row("QmaxSetID").GetType IsNot GetType(DBNull) Then
                rows = sDTTab.Select(String.Format("MUID='{0}'", row("QmaxSetID")))
                If rows.Length > 0 Then
                    rows(0).Delete()
                End If

                rows = sDTTabD.Select(String.Format("TabID='{0}'", row("QmaxSetID")))
                If rows.Length > 0 Then
                    For rowIndex As Integer = 0 To rows.Length - 1
                        rows(rowIndex).Delete()
                    Next
                End If
            End If

            ' The shape index row is matched on the pump's numeric OBJECTID, so this filter has no
            ' quotes.
            rows = sDTPumpShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If

            ' The pump row is deleted last, after its OBJECTID and QmaxSetID have already been
            ' read for the lookups above.
            row.Delete()

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeletePump", ex, "")
        End Try

    End Sub

#End Region

#Region "Weir"
    ''' <summary>
    ''' Synchronizes the msm_Weir table with the enabled k_preliv features, along with the weir
    ''' shape index and the curve tables. All four tables are loaded, edited in memory and written
    ''' back before being disposed.
    ''' </summary>
    Private Sub SaveWeirTable(ByVal dbCon As OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try

            ' A Nothing result is treated as an empty list, so the Count test below cannot fail.
            Dim fColl As List(Of IFeature) = unEdService.Table("k_preliv").SelectFeatures("ENABLED=True")
            If fColl Is Nothing Then fColl = New List(Of IFeature)
            ' When no weir is enabled and synchronization is off, this whole block is skipped.
            If fColl.Count > 0 OrElse boolSynchronization = True Then
                ' The grid size is read once and passed to every UpdateWeir call for the shape
                ' index computation.
                Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "msm_Weir")
                Dim sTableStructData As IFeatureTable = unEdService.Table("c_data")
                ' GetDataTableAdapter fills both the table and its adapter by reference. The
                ' adapter is kept so that Update can write back the inserts, edits and deletions
                ' made in memory.
                Dim sDTWeir As DataTable = Nothing : Dim sDAWeir As OleDbDataAdapter = Nothing : GetDataTableAdapter(dbCon, "SELECT * FROM msm_Weir order by OBJECTID", sDTWeir, sDAWeir)
                Dim sDTWeirShapeIndex As DataTable = Nothing : Dim sDAWeirShapeIndex As OleDbDataAdapter = Nothing : GetDataTableAdapter(dbCon, "SELECT * FROM msm_Weir_SHAPE_Index order by IndexedObjectId", sDTWeirShapeIndex, sDAWeirShapeIndex)
                Dim sDTTab As DataTable = Nothing : Dim sDATab As OleDbDataAdapter = Nothing : GetDataTableAdapter(dbCon, "SELECT * FROM ms_Tab order by MUID", sDTTab, sDATab)
                Dim sDTTabD As DataTable = Nothing : Dim sDATabD As OleDbDataAdapter = Nothing : GetDataTableAdapter(dbCon, "SELECT * FROM ms_TabD order by TabID, Sqn", sDTTabD, sDATabD)
                Dim rows() As DataRow
                'Delete invalid Weir in Mike Urban database
                If boolSynchronization = True Then
                    ' When synchronization is on, disabled features are matched to existing weir
                    ' rows by MUID and deleted with their dependent rows. This happens before the
                    ' enabled weirs are processed.
                    Dim fColl_invalid As List(Of IFeature) = unEdService.Table("k_preliv").SelectFeatures("ENABLED=False")
                    If fColl_invalid IsNot Nothing AndAlso fColl_invalid.Count > 0 Then
                        For i As Integer = 0 To fColl_invalid.Count - 1
                            rows = sDTWeir.Select(String.Format("MUID='{0}'", fColl_invalid(i).sellaTiaID))
                            If rows.Length > 0 Then
                                DeleteWeir(fColl_invalid(i), rows(0), sDTWeirShapeIndex, sDTTab, sDTTabD)
                            End If
                        Next
                    End If
                End If
                'Insert or Update valid weir in Mike Urban database
                Dim icount As Integer = fColl.Count - 1
                ' Progress runs from 0 to 99 and is reported only when the integer percentage
                ' changes. For example, with 200 weirs, row 50 reports 25.
                Dim pp As Integer = 0
                unEdService.ProgressValue(pp)
                For rowIdx As Integer = 0 To icount
                    ' Integer division is avoided because 100 * rowIdx / count is a Double
                    ' division before CInt rounds it.
                    Dim p As Integer = CInt(100 * (rowIdx) / (icount + 1))
                    If p <> pp Then pp = p : unEdService.ProgressValue(pp)
                    rows = sDTWeir.Select(String.Format("MUID='{0}'", fColl(rowIdx).sellaTiaID))
                    If rows.Length > 0 Then
                        ' The FROMNODE and TONODE flags come from the loaded schema, so node ids
                        ' are written only when those columns exist in msm_Weir.
                        UpdateWeir(fColl(rowIdx), sTableStructData, idxGridSize, rows(0), sDTWeirShapeIndex, sDTTab, sDTTabD, sDTWeir.Columns.Contains("FROMNODE"), _
                                   sDTWeir.Columns.Contains("TONODE"), sOptionalAttributes)
                    Else
                        ' A weir with no MUID match is inserted as a new row and gets the next
                        ' free OBJECTID.
                        InsertNewWeir(fColl(rowIdx), sTableStructData, idxGridSize, sDTWeir, sDTWeirShapeIndex, sDTTab, sDTTabD, sOptionalAttributes)
                    End If
                Next

                'Save weir data;
                Try
                    ' Each table is saved in its own Try, so a failure in one is logged and the
                    ' next table is still saved. AcceptChanges runs only after a
                    ' successful Update.
                    sDAWeir.Update(sDTWeir)
                    sDTWeir.AcceptChanges()
                Catch ex1 As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveWeirTable", ex1, "")
                End Try

                'Save shape index data;
                Try
                    sDAWeirShapeIndex.Update(sDTWeirShapeIndex)
                    sDTWeirShapeIndex.AcceptChanges()
                Catch ex1 As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveWeirTable", ex1, "")
                End Try

                'Save Curve data;
                Try
                    sDATab.Update(sDTTab)
                    sDTTab.AcceptChanges()
                Catch ex1 As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveWeirTable", ex1, "")
                End Try

                Try
                    sDATabD.Update(sDTTabD)
                    sDTTabD.AcceptChanges()
                Catch ex1 As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveWeirTable", ex1, "")
                End Try

                ' The tables and adapters are disposed only after all four save steps have run,
                ' whether those steps succeeded or not.
                sDTWeir.Dispose()
                sDTWeir = Nothing : sDAWeir.Dispose()
                sDAWeir = Nothing
                sDTWeirShapeIndex.Dispose()
                sDTWeirShapeIndex = Nothing : sDAWeirShapeIndex.Dispose()
                sDAWeirShapeIndex = Nothing
                sDTTab.Dispose()
                sDTTab = Nothing : sDATab.Dispose()
                sDATab = Nothing
                sDTTabD.Dispose()
                sDTTabD = Nothing : sDATabD.Dispose()
                sDATabD = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveWeirTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a weir row with the next OBJECTID and the feature's ID as MUID, fills it through
    ''' UpdateWeir and adds it to msm_Weir.
    ''' </summary>
    Private Sub InsertNewWeir(ByVal k_preliv As IFeature, ByVal sTableStructData As IFeatureTable, ByVal idxGridSize As Double, ByRef sDTWeir As DataTable, ByRef sDTWeirShapeIndex As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try

            Dim recordID As Integer = 1
            Dim row As DataRow = sDTWeir.NewRow
            ' The id is 1 for an empty table, or else MAX(OBJECTID)+1. Because each inserted row
            ' is added before the next insert, ids stay unique within one run.
            If Not IsDBNull(sDTWeir.Compute("MAX(OBJECTID)", "")) Then recordID = CInt(sDTWeir.Compute("MAX(OBJECTID)", "")) + 1
            row("OBJECTID") = recordID
            row("MUID") = k_preliv.sellaTiaID
            ' The OBJECTID must be set before UpdateWeir runs, because the shape index row is
            ' keyed by it.
            UpdateWeir(k_preliv, sTableStructData, idxGridSize, row, sDTWeirShapeIndex, sDTTab, sDTTabD, sDTWeir.Columns.Contains("FROMNODE"), sDTWeir.Columns.Contains("TONODE"), sOptionalAttributes)
            ' The row is added after UpdateWeir, so a weir whose update threw still gets added
            ' with the fields set before the exception.
            sDTWeir.Rows.Add(row)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewWeir", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the feature's attributes, optional attributes, node links, curve and geometry onto an
    ''' msm_Weir row. Null source values generally leave the target field unchanged, except where a
    ''' field is explicitly set to DBNull.
    ''' </summary>
    Private Sub UpdateWeir(ByVal k_preliv As IFeature, ByVal sTableStructData As IFeatureTable, ByVal idxGridSize As Double, ByRef row As DataRow, ByRef sDTWeirShapeIndex As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable, ByVal UpdateFromNode As Boolean, ByVal UpdateToNode As Boolean, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try

            Dim fType As Integer = 0
            ' A value of -1 in the drainage system field, or a null, is written as DBNull, so -1
            ' never reaches NetTypeNo.
            If k_preliv.DataRow("c_system_odvodneni").GetType IsNot GetType(DBNull) Then
                fType = Convert.ToInt32(k_preliv.DataRow("c_system_odvodneni"))
                If fType <> -1 Then
                    row("NetTypeNo") = fType
                Else
                    row("NetTypeNo") = DBNull.Value
                End If
            Else
                row("NetTypeNo") = DBNull.Value
            End If

            ' Profile type 3 gives TypeNo 3 and any other value gives TypeNo 1. A null profile
            ' type leaves TypeNo as it was.
            If k_preliv.DataRow("c_profil_typ").GetType IsNot GetType(DBNull) Then
                Dim wt As Integer = CInt(k_preliv.DataRow("c_profil_typ"))
                If wt = 3 Then row("TypeNo") = 3 Else row("TypeNo") = 1
            End If

            If k_preliv.DataRow("c_vypocet_typ").GetType IsNot GetType(DBNull) Then
                ' Calculation type 4 selects MethodNo 1 and is the only case that writes a curve.
                ' Type 5 and every other value give MethodNo 2.
                Select Case CInt(k_preliv.DataRow("c_vypocet_typ"))
                    Case 4
                        row("MethodNo") = 1

                        'in this case is necessary add curve
                        If k_preliv.DataRow("c_qh_nazev").GetType IsNot GetType(DBNull) AndAlso ExpSynch_WeirCurve Then
                            ' QHID is set only when a curve name exists and weir curve export is
                            ' enabled. The curve rows are written under that same name.
                            row("QHID") = k_preliv.DataRow("c_qh_nazev")
                            UpdateWeirCurve(k_preliv, sTableStructData.DataTable, sDTTab, sDTTabD)
                        End If
                    Case 5
                        row("MethodNo") = 2
                    Case Else
                        row("MethodNo") = 2
                End Select
            End If

            ' A SubType of 1 gives an AngleNo of 0, and every other subtype gives 90.
            If k_preliv.SubType = 1 Then
                row("AngleNo") = 0
            Else
                row("AngleNo") = 90
            End If

            ' Width, crest level and coefficient are copied as they are, without conversion. The
            ' description is trimmed before it is stored.
            If k_preliv.DataRow("sirka").GetType IsNot GetType(DBNull) Then row("Crestwidth") = k_preliv.DataRow("sirka")
            If k_preliv.DataRow("uroven_hrany").GetType IsNot GetType(DBNull) Then row("Crestlevel") = k_preliv.DataRow("uroven_hrany")
            If k_preliv.DataRow("vypocet_hodnota").GetType IsNot GetType(DBNull) Then row("Coeff") = k_preliv.DataRow("vypocet_hodnota")
            If k_preliv.DataRow("poznamka").GetType IsNot GetType(DBNull) Then row("Description") = k_preliv.DataRow("poznamka").ToString().Trim()


            'Optional Attributes
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then

                ' An attribute is written only when the column exists in both the feature table
                ' and msm_Weir.
                For Each attribName As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    If k_preliv.Parent.DataTable.Columns.Contains(attribName.Key) Then
                        If row.Table.Columns.Contains(attribName.Key) Then
                            ' The type check uses the DataColumn stored in the dictionary, not the
                            ' column in msm_Weir. String attributes are always written as trimmed
                            ' text, and a null becomes an empty string.
                            If attribName.Value.DataType Is GetType(String) Then
                                row(attribName.Key) = k_preliv.DataRow(attribName.Key).ToString().Trim
                            ElseIf attribName.Key.Substring(attribName.Key.Length - 2, 2).Equals("_S") Then
                                If k_preliv.DataRow(attribName.Key).GetType IsNot GetType(DBNull) Then
                                    fType = Convert.ToInt32(k_preliv.DataRow(attribName.Key))
                                    If fType <> -1 Then
                                        row(attribName.Key) = fType
                                    Else
                                        row(attribName.Key) = DBNull.Value
                                    End If
                                Else
                                    row(attribName.Key) = DBNull.Value
                                End If
                            Else
                                ' Any other null source value is replaced with the DefaultValue of
                                ' the dictionary column.
                                If TypeOf (k_preliv.DataRow(attribName.Key)) IsNot DBNull Then
                                    row(attribName.Key) = k_preliv.DataRow(attribName.Key)
                                Else
                                    row(attribName.Key) = attribName.Value.DefaultValue
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' A node id is written only when the link exists and has a non-empty FeatureID.
            ' Otherwise any existing FROMNODE or TONODE value is kept.
            If UpdateFromNode = True Then
                If k_preliv.FromConnection IsNot Nothing AndAlso k_preliv.FromConnection.FeatureID.Length > 0 Then
                    row("FROMNODE") = k_preliv.FromConnection.FeatureID
                End If
            End If

            If UpdateToNode = True Then
                If k_preliv.ToConnection IsNot Nothing AndAlso k_preliv.ToConnection.FeatureID.Length > 0 Then
                    row("TONODE") = k_preliv.ToConnection.FeatureID
                End If
            End If

            ' The binary SHAPE value, SHAPE_Length and the shape index row are all rebuilt only
            ' when weir topology export is enabled.
            If ExpSynch_WeirTopo = True Then
                Dim indexByte As Integer = 0
                Dim b_length() As Byte = {}
                ' The buffer holds a 48-byte header plus 16 bytes per vertex, one X and one Y
                ' double. For example, a 2-vertex weir needs 80 bytes, and the upper bound of the
                ' array is 79.
                ReDim b_length(48 + k_preliv.GraphicObject.Vertexes.Count * 2 * 8 - 1)
                Call SetIntegerToByteArray(3, indexByte, b_length)
                Call SetDoubleToByteArray(k_preliv.GraphicObject.Extends.Xmin, indexByte, b_length)
                Call SetDoubleToByteArray(k_preliv.GraphicObject.Extends.Ymin, indexByte, b_length)
                Call SetDoubleToByteArray(k_preliv.GraphicObject.Extends.Xmax, indexByte, b_length)
                Call SetDoubleToByteArray(k_preliv.GraphicObject.Extends.Ymax, indexByte, b_length)
                Call SetIntegerToByteArray(1, indexByte, b_length)
                Call SetIntegerToByteArray(k_preliv.GraphicObject.Vertexes.Count, indexByte, b_length)
                Call SetIntegerToByteArray(0, indexByte, b_length)
                For i As Integer = 0 To k_preliv.GraphicObject.Vertexes.Count - 1
                    Call SetDoubleToByteArray(k_preliv.GraphicObject.Vertexes(i).X, indexByte, b_length)
                    Call SetDoubleToByteArray(k_preliv.GraphicObject.Vertexes(i).Y, indexByte, b_length)
                Next
                ' Fields are written in a fixed order, with indexByte advancing through the
                ' buffer: a leading integer, the extent (Xmin, Ymin, Xmax, Ymax), then the three
                ' integers shown and finally the vertex coordinates in order.
                row("SHAPE") = b_length

                ' SHAPE_Length is computed from the same vertices that are written into SHAPE.
                Dim lineLen As Double = LengthOfPolyline(k_preliv.GraphicObject.Vertexes)
                row("SHAPE_Length") = lineLen
                Dim rows() As DataRow
                ' An existing index row for this OBJECTID is updated in place. Otherwise a new one
                ' is filled and added, so each weir has at most one index row added here.
                rows = sDTWeirShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
                If rows.Length > 0 Then
                    Call UpdateLineObjectShapeIndexTable(k_preliv, idxGridSize, rows(0))
                Else
                    Dim rowIndex As DataRow = sDTWeirShapeIndex.NewRow
                    rowIndex("IndexedObjectId") = row("OBJECTID")
                    Call UpdateLineObjectShapeIndexTable(k_preliv, idxGridSize, rowIndex)
                    sDTWeirShapeIndex.Rows.Add(rowIndex)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateWeir", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks a weir row for deletion along with its shape index row and, where it applies, the
    ''' curve rows named in its QHID.
    ''' </summary>
    Private Sub DeleteWeir(ByVal k_preliv As IFeature, ByRef row As DataRow, ByRef sDTWeirShapeIndex As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable)
        Try
            Dim rows() As DataRow
            ' The curve tables are removed only for Q-H weirs that have a curve name. A null
            ' MethodNo skips the curve tables.
            If row("MethodNo").GetType IsNot GetType(DBNull) AndAlso CInt(row("MethodNo")) = 1 AndAlso row("QHID").GetType IsNot GetType(DBNull) Then
                rows = sDTTab.Select(String.Format("MUID='{0}'", row("QHID")))
                If rows.Length > 0 Then
                    rows(0).Delete()
                End If

                rows = sDTTabD.Select(String.Format("TabID='{0}'", row("QHID")))
                If rows.Length > 0 Then
                    For i As Integer = 0 To rows.Length - 1
                        rows(i).Delete()
                    Next
                End If
            End If

            ' The shape index entry is removed whether or not the weir had a curve.
            rows = sDTWeirShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If

            ' The weir row is deleted last, after its MethodNo, QHID and OBJECTID have been read
            ' for the lookups above.
            row.Delete()

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteWeir", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Works like UpdatePumpCurve: it reuses or creates the ms_Tab header for the weir's curve
    ''' name, fills it, and rewrites its points.
    ''' </summary>
    Private Sub UpdateWeirCurve(ByVal k_preliv As IFeature, ByVal dt As DataTable, ByRef sDTTab As DataTable, ByRef sDTTabD As DataTable)
        Try

            Dim row As DataRow
            Dim rows() As DataRow
            ' The MUID comparison uses the same curve name that UpdateWeir has just stored in
            ' QHID.
            rows = sDTTab.Select(String.Format("MUID='{0}'", k_preliv.DataRow("c_qh_nazev")))
            If rows.Length > 0 Then
                UpdateWeirCurveTables(k_preliv, dt, rows(0), sDTTabD)
            Else
                row = sDTTab.NewRow
                If IsDBNull(sDTTab.Compute("MAX(OBJECTID)", "")) Then
                    row("OBJECTID") = 1
                Else
                    row("OBJECTID") = CInt(sDTTab.Compute("MAX(OBJECTID)", "")) + 1
                End If
                row("MUID") = k_preliv.DataRow("c_qh_nazev")
                UpdateWeirCurveTables(k_preliv, dt, row, sDTTabD)
                sDTTab.Rows.Add(row)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateWeirCurve", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the header fields and replaces this curve's ms_TabD points with the arrays returned by
    ''' GetWeirCurve.
    ''' </summary>
    Private Sub UpdateWeirCurveTables(ByVal k_preliv As IFeature, ByVal dt As DataTable, ByRef new_row As DataRow, ByRef sDTTabD As DataTable)
        Try

            Dim h() As Double = Nothing
            Dim Q() As Double = Nothing
            Dim strDesc As String = String.Empty

            ' The Boolean result is ignored, because a stored curve and the default curve are
            ' written in the same way.
            Call GetWeirCurve(k_preliv, dt, h, Q, strDesc)

            ' TypeNo is 6 in every case, whether or not a stored curve was found.
            new_row("TypeNo") = 6
            new_row("Description") = strDesc
            ' This exit is reached only if GetWeirCurve threw before filling the arrays. The
            ' existing points are then kept.
            If h Is Nothing OrElse Q Is Nothing Then Exit Sub

            'Reset value in table ms_TabD
            Dim rows() As DataRow
            ' Every existing point with this TabID is marked for deletion before the new points
            ' are written.
            rows = sDTTabD.Select(String.Format("TabID='{0}'", k_preliv.DataRow("c_qh_nazev")))
            Dim icount As Integer = rows.Length
            If icount > 0 Then
                icount = icount - 1
                For rowIndex As Integer = 0 To icount
                    rows(rowIndex).Delete()
                Next
            End If

            ' A point is added for each element of h, with Sqn counting from 1 and OBJECTID
            ' counting from MAX+1 as in the pump version. This assumes Q has the same length as h.
            icount = h.Length - 1
            For rowIndex As Integer = 0 To icount
                Dim row As DataRow = sDTTabD.NewRow
                If IsDBNull(sDTTabD.Compute("MAX(OBJECTID)", "")) Then
                    row("OBJECTID") = 1
                Else
                    row("OBJECTID") = CInt(sDTTabD.Compute("MAX(OBJECTID)", "")) + 1
                End If
                row("TabID") = k_preliv.DataRow("c_qh_nazev")
                row("Sqn") = rowIndex + 1
                row("Value1") = h(rowIndex)
                row("Value2") = Q(rowIndex)
                sDTTabD.Rows.Add(row)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateWeirCurveTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the weir's curve among structure rows of type 3 only and decodes its points from
    ''' h1. If no row matches, it fills a two-point default curve and returns False.
    ''' </summary>
    Private Function GetWeirCurve(ByVal k_preliv As IFeature, ByVal dt As DataTable, ByRef h() As Double, ByRef Q() As Double, ByRef strDesc As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim rows() As DataRow
            ' The curve name is compared as an exact quoted string, and only the first matching
            ' row is used.
            rows = dt.Select(String.Format("nazev='{0}' and typ=3", k_preliv.DataRow("c_qh_nazev")))
            If rows.Length > 0 Then
                Dim pt_byte() As Byte = CType(rows(0)("h1"), Byte())
                Call GetWKBObjectFromByteArray(Q, h, pt_byte)
                If rows(0)("poznamka").GetType IsNot GetType(DBNull) Then
                    strDesc = rows(0)("poznamka").ToString()
                Else
                    strDesc = "Data from BraraRex"
                End If
                result = True
            Else
                ' The default curve runs from (0,0) to head 5 at flow 1, which is half the head of
                ' the pump default of 10.
                ReDim h(1) : h(0) = 0 : h(1) = 5.0
                ReDim Q(1) : Q(0) = 0 : Q(1) = 1.0
                strDesc = "BraraRex: (Q=1)/(H=5)"
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetWeirCurve", ex, "")
        End Try
        Return result
    End Function

#End Region

#End Region

End Module
