' Copies catchment and point-inflow features into the hydraulic model's tables, which are held as
' ADO.NET DataTables. Each target row is found by a key: for a catchment, its CatchID; for an
' inflow, its MUID. The row is then updated, inserted or deleted. A catchment feeds its own row
' first, then a runoff row keyed by CatchID, then an optional polygon record with its shape-index
' row. When the catchment is tied to a node, it also feeds a connection row and a centroid-to-node
' link line with its own shape-index row; deletion walks the same chain. Point inflows are read
' through OleDb adapters, updated, inserted or deleted in memory, and written back. New rows take
' MAX(OBJECTID)+1, and geometry is stored as shapefile-style byte records.
Imports sellaTia.TypeLib
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports OSGeo.OGR
Imports OSGeo.OSR

Partial Module unEdExportMikeUrban

#Region "catchment"

    ''' <summary>
    ''' Writes the attributes of catchment feature povodi into row, then brings the dependent rows
    ''' into line. The runoff row is always handled. Geometry and shape index are handled only when
    ''' ExpSynch_CatchmentTopo is set, and the connection and link rows only when the feature is
    ''' tied to a node. An exception is logged and ends the work for this feature, but writes
    ''' already made to the tables stay in place.
    ''' </summary>
    Private Sub UpdateCatchment(ByVal povodi As IFeature, ByVal idxGridSize As Double, ByVal idxGridSizeConLink As Double, _
                                ByRef row As DataRow, _
                                ByRef sDTCatchmentShapeIndex As DataTable, _
                                ByRef sDTCatchCon As DataTable, _
                                ByRef sDTCatchConLink As DataTable, _
                                ByRef sDTCatchConLinkShapeIndex As DataTable, _
                                ByRef sDTHModA As DataTable, _
                                ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            ' value is shared by NetTypeNo and the "_S" attributes. A source value of -1 means
            ' "not set" and is stored as DBNull; for example, c_system_odvodneni 2 gives 2, while
            ' -1 or null gives DBNull.
            Dim value As Integer = Nothing
            '1. update attributes in hydraulic model catchment layer
            'NetTypeNo
            value = 0
            If (Not povodi.DataRow("c_system_odvodneni").GetType() Is GetType(System.DBNull)) Then
                value = Convert.ToInt32(povodi.DataRow("c_system_odvodneni"))
                If (Not (value = -1)) Then
                    row("NetTypeNo") = value
                Else
                    row("NetTypeNo") = System.DBNull.Value
                End If
            Else
                row("NetTypeNo") = System.DBNull.Value
            End If
            'Persons  and PesNo
            If (Not povodi.DataRow("obyvatel").GetType() Is GetType(System.DBNull)) Then
                ' Persons is overwritten only when obyvatel has a value. PesNo records that fact
                ' as 1 or 0, so a null source leaves Persons as it was but flags it as absent.
                row("Persons") = povodi.DataRow("obyvatel")
                row("PesNo") = 1
            Else
                row("PesNo") = 0
            End If
            'Area
            If (Not povodi.DataRow("plocha").GetType() Is GetType(System.DBNull)) Then
                ' Area and Description keep their previous values when the source is null, unlike
                ' NetTypeNo, which is cleared.
                row("Area") = povodi.DataRow("plocha")
            End If
            'Description
            If (Not povodi.DataRow("poznamka").GetType() Is GetType(System.DBNull)) Then
                row("Description") = povodi.DataRow("poznamka").ToString.Trim
            End If
            'optional attributes
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                ' Each optional attribute is copied only when both the feature's table and the
                ' target table have the column. The dictionary's DataColumn supplies the type test
                ' and the fallback default.
                Dim txtValue As String = String.Empty
                'projiti vsech atributu ve slovniku
                For Each oaKeyValue As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    'je hodnota optional atributu vubec dostupna (tabulka obsahuje tento atribut)
                    If povodi.Parent.DataTable.Columns.Contains(oaKeyValue.Key) AndAlso row.Table.Columns.Contains(oaKeyValue.Key) Then
                        If oaKeyValue.Value.DataType Is GetType(System.String) Then
                            'STRING
                            txtValue = povodi.DataRow(oaKeyValue.Key).ToString.Trim
                            'trim leading and trailing single quote
                            If (txtValue.StartsWith("'") AndAlso txtValue.EndsWith("'")) Then
                                ' One pair of enclosing single quotes is removed, so "'A12'"
                                ' becomes "A12"; a quote on only one side is kept.
                                txtValue = txtValue.Substring(1, txtValue.Length - 2)
                            End If
                            row(oaKeyValue.Key) = txtValue
                        ElseIf oaKeyValue.Key.Substring(oaKeyValue.Key.Length - 2, 2).Equals("_S") Then
                            ' combobox
                            If (Not povodi.DataRow(oaKeyValue.Key).GetType() Is GetType(System.DBNull)) Then
                                ' A non-string key ending in "_S" is treated as a code value: -1
                                ' and null both become DBNull, and other values are stored as
                                ' integers.
                                value = Convert.ToInt32(povodi.DataRow(oaKeyValue.Key))
                                If (Not (value = -1)) Then
                                    row(oaKeyValue.Key) = value
                                Else
                                    row(oaKeyValue.Key) = System.DBNull.Value
                                End If
                            Else
                                row(oaKeyValue.Key) = System.DBNull.Value
                            End If
                        Else
                            'OTHER TYPES (INT,DATEIME,DOUBLE,CURRENCY,...)
                            If Not TypeOf povodi.DataRow(oaKeyValue.Key) Is DBNull Then
                                row(oaKeyValue.Key) = povodi.DataRow(oaKeyValue.Key)
                            Else
                                ' A null source value for any other type is replaced by the
                                ' default of the dictionary's column, not by DBNull.
                                row(oaKeyValue.Key) = oaKeyValue.Value.DefaultValue
                            End If
                        End If
                    End If
                Next
            End If
            '2. update attributes in tabular structures
            'hmota odvodnena
            UpdateHModA(povodi, sDTHModA, sOptionalAttributes)
            'kontrola topologieee 
            Dim vertexes As List(Of unEdPoint) = povodi.GraphicObject.Vertexes.ToArray.ToList()
            'kontrola, zda pocatecni a koncovy bod jsou v nejake vzdalenosti > 0.1 m => pokud ne pak dodatecne pridani posledniho bodu vyplnujiciho pocatecni bod
            If PointToPointDistance(vertexes(0), vertexes(vertexes.Count - 1)) > 0.1 Then
                ' If the first and last vertices are more than 0.1 apart, the ring is closed by
                ' appending a copy of the first vertex to the local list. For example, first (0,0)
                ' and last (10,0) gives an extra (0,0), while a gap of 0.05 is accepted as already
                ' closed. The centroid and all geometry below use this closed list.
                Dim vertexToAdd As unEdPoint = New unEdPoint(vertexes(0).X, vertexes(0).Y, vertexes(0).Z)
                vertexes.Add(vertexToAdd)
            End If
            'Definice: Centroid, Vahovy stred polygonu
            Dim centroid As unEdPoint = CentroidOfPolygon(vertexes)
            'save single features  (ESRI Shapefile)
            If ExpSynch_CatchmentTopo Then
                'geometrie
                Dim byteIndex As Integer = Nothing
                ' The record has a 48-byte header (4 type, 32 extents, 4 part count, 4 point
                ' count, 4 part start) plus 16 bytes per x,y pair. Five vertices give 48 + 80 =
                ' 128 bytes. Shape type 5 is a polygon; byteIndex starts at 0, and the writes must
                ' follow this exact field order.
                Dim ashape As Byte() = New Byte(48 + (vertexes.Count * 2 * 8) - 1) {}
                'geometry type
                SetIntegerToByteArray(5, byteIndex, ashape)
                'extends 8*4 =32
                SetDoubleToByteArray(povodi.GraphicObject.Extends.Xmin, byteIndex, ashape)
                SetDoubleToByteArray(povodi.GraphicObject.Extends.Ymin, byteIndex, ashape)
                SetDoubleToByteArray(povodi.GraphicObject.Extends.Xmax, byteIndex, ashape)
                SetDoubleToByteArray(povodi.GraphicObject.Extends.Ymax, byteIndex, ashape)
                ' NumParts 4
                SetIntegerToByteArray(1, byteIndex, ashape)
                ' NumPoints  4
                SetIntegerToByteArray(vertexes.Count, byteIndex, ashape)
                ' Parts (NumParts * 4)
                SetIntegerToByteArray(0, byteIndex, ashape)
                Dim length As Double = 0.0
                Dim area As Double = 0.0
                ' Only X and Y go into the record; Z is dropped. A single part starting at index 0
                ' holds every vertex in ring order.
                For j As Integer = 0 To vertexes.Count - 1
                    'souradnice x,y
                    SetDoubleToByteArray(vertexes(j).X, byteIndex, ashape)
                    SetDoubleToByteArray(vertexes(j).Y, byteIndex, ashape)
                    If j <> 0 Then
                        length = length + PointToPointDistance(vertexes(j - 1), vertexes(j))
                    End If
                Next
                row("SHAPE") = ashape
                ' SHAPE_Length takes LengthOfPolyline over the closed vertex list, so the closing
                ' edge is included. The variable area is only a temporary here.
                area = LengthOfPolyline(vertexes)
                'SHAPE_Length
                row("SHAPE_Length") = area
                '3. update shape index
                'Area_C, SHAPE_Area
                area = Math.Abs(AreaOfPolygon(vertexes))
                ' Abs removes any sign AreaOfPolygon gives for the ring's direction. Area_C is
                ' SHAPE_Area divided by 10000, so 25000 becomes 2.5.
                row("Area_C") = area / 10000
                row("SHAPE_Area") = area
                'geometric center
                row("X_C") = centroid.X
                row("Y_C") = centroid.Y
                'Shape Index
                Dim rowsShapeIndex() As DataRow = sDTCatchmentShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
                ' Shape-index rows are keyed by the catchment's OBJECTID; the first match is
                ' updated, otherwise a new row is filled and then added.
                If rowsShapeIndex.Length > 0 Then
                    'update shape index
                    UpdateLineObjectShapeIndexTable(povodi, idxGridSize, rowsShapeIndex(0))
                Else
                    'new entry in shape index
                    Dim newrowShapeIndex As DataRow = sDTCatchmentShapeIndex.NewRow
                    newrowShapeIndex("IndexedObjectId") = row("OBJECTID")
                    UpdateLineObjectShapeIndexTable(povodi, idxGridSize, newrowShapeIndex)
                    sDTCatchmentShapeIndex.Rows.Add(newrowShapeIndex)
                End If
            End If
            'napojeni do uzlu?
            If povodi.ToConnection IsNot Nothing AndAlso povodi.ToConnection.FeatureID.Length > 0 Then
                'povodi.ToConnection je nastaveno = catchment.tie
                'insert to catchconn table
                'pocitani puvodniho ID (MESO) muze byt zavadejici
                Dim catchConnId As Integer = 1
                ' uzel is filled ByRef by UpdateCatchConTable, so the connection must be handled
                ' before the link, which needs the node's position.
                Dim uzel As IFeature = Nothing
                ' CatchID is compared as a quoted string; for an existing connection, its MUID,
                ' not its OBJECTID, becomes catchConnId.
                Dim drs As DataRow() = sDTCatchCon.Select(String.Format("CatchID='{0}'", povodi.sellaTiaID))
                If drs.Length > 0 Then
                    catchConnId = CInt(drs(0).Item("MUID"))
                    UpdateCatchConTable(povodi, drs(0), uzel)
                Else
                    'add new CatchCon to table
                    Dim newrowCatchCon As DataRow = sDTCatchCon.NewRow
                    ' A new id is MAX(OBJECTID)+1; on an empty table Compute returns DBNull and
                    ' the id stays 1. With OBJECTIDs 1 to 7 the new row gets 8, used for both
                    ' OBJECTID and MUID.
                    If Not IsDBNull(sDTCatchCon.Compute("MAX(OBJECTID)", "")) Then
                        catchConnId = CInt(sDTCatchCon.Compute("MAX(OBJECTID)", "")) + 1
                    End If
                    newrowCatchCon("OBJECTID") = catchConnId
                    newrowCatchCon("MUID") = catchConnId
                    newrowCatchCon("CatchID") = povodi.sellaTiaID
                    UpdateCatchConTable(povodi, newrowCatchCon, uzel)
                    ' The row is added only after it is filled. Later Compute calls therefore see
                    ' it, and the next connection gets a higher id.
                    sDTCatchCon.Rows.Add(newrowCatchCon)
                End If
                'autogenerate CatchConLink
                drs = sDTCatchConLink.Select(String.Format("CatchConID={0}", catchConnId))
                If drs.Length > 0 Then
                    ' centroid was computed outside the ExpSynch_CatchmentTopo branch, so the link
                    ' gets its start point even when catchment geometry is not written.
                    UpdateCatchConLink(povodi, centroid, uzel, idxGridSizeConLink, drs(0), sDTCatchConLink, sDTCatchConLinkShapeIndex)
                Else
                    'add new CatchConnLink to table
                    Dim newrowCatchCon As DataRow = sDTCatchConLink.NewRow
                    ' Link ids are allocated independently of connection ids; MUID simply copies
                    ' the new OBJECTID.
                    If IsDBNull(sDTCatchConLink.Compute("MAX(OBJECTID)", "")) Then
                        newrowCatchCon("OBJECTID") = 1
                    Else
                        newrowCatchCon("OBJECTID") = CInt(sDTCatchConLink.Compute("MAX(OBJECTID)", "")) + 1
                    End If
                    newrowCatchCon("MUID") = newrowCatchCon("OBJECTID")
                    ' CatchConID ties the link to the connection's MUID, the same value used in
                    ' the lookup above.
                    newrowCatchCon("CatchConID") = catchConnId
                    UpdateCatchConLink(povodi, centroid, uzel, idxGridSizeConLink, newrowCatchCon, sDTCatchConLink, sDTCatchConLinkShapeIndex)
                    sDTCatchConLink.Rows.Add(newrowCatchCon)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateCatchment", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one runoff row per catchment, matched by CatchID. A new row gets MAX(OBJECTID)+1, or 1
    ''' on an empty table, and is passed with IsNewRecord True so that its blank ParAID is not read.
    ''' It is added to the table only after being filled.
    ''' </summary>
    Private Sub UpdateHModA(ByVal povodi As IFeature, _
                            ByRef sDTHModA As DataTable, _
                            ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim rows() As DataRow = sDTHModA.Select(String.Format("CatchID='{0}'", povodi.sellaTiaID))
            If rows.Length > 0 Then
                UpdateHModATable(povodi, rows(0), sOptionalAttributes, False)
            Else
                Dim newrow As DataRow = sDTHModA.NewRow
                If IsDBNull(sDTHModA.Compute("MAX(OBJECTID)", "")) Then
                    newrow("OBJECTID") = 1
                Else
                    newrow("OBJECTID") = CInt(sDTHModA.Compute("MAX(OBJECTID)", "")) + 1
                End If
                newrow("CatchID") = povodi.sellaTiaID
                UpdateHModATable(povodi, newrow, sOptionalAttributes, True)
                sDTHModA.Rows.Add(newrow)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateHModA", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a runoff row from the feature. ImpArea is kf scaled by 100, so kf 0.35 gives 35; a
    ''' null kf clears it.
    ''' </summary>
    Private Sub UpdateHModATable(ByVal povodi As IFeature, ByRef row As DataRow, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn), Optional ByVal IsNewRecord As Boolean = False)
        Try
            'ImpArea
            If (Not povodi.DataRow("kf").GetType() Is GetType(System.DBNull)) Then
                row("ImpArea") = 100 * CType(povodi.DataRow("kf"), Double)
            Else
                row("ImpArea") = System.DBNull.Value
            End If
            ' ParAID
            ' pokud atribut DEFAULT_JM_ODV neexistuje vezmi  "-DEFAULT-"
            Dim ParAID As String = "-DEFAULT-"
            If IsNewRecord = False Then
                'aktualizce
                'pokud existuje hodnota ve feautre tabulce> vezmi
                If Not (row("ParAID").GetType() Is GetType(System.DBNull)) Then
                    ParAID = CType(row("ParAID"), String)
                End If
            End If
            'pokud existuje atribut NEBPO_DEFAULT_JM_ODV hodnota      
            If povodi.Parent.DataTable.Columns.Contains("ParAID") Then
                If Not (povodi.DataRow("ParAID").GetType() Is GetType(System.DBNull)) Then
                    ParAID = povodi.DataRow("ParAID")
                End If
            End If

            row("ParAID") = ParAID
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                Dim txtValue As String = String.Empty
                'projiti vsech atributu ve slovniku
                For Each oaKeyValue As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    'je hodnota optional atributu vubec dostupna (tabulka obsahuje tento atribut)
                    If povodi.Parent.DataTable.Columns.Contains(oaKeyValue.Key) AndAlso row.Table.Columns.Contains(oaKeyValue.Key) Then

                        ' Unlike the catchment row, no "_S" code handling is done here. Non-string
                        ' values are copied as they are, or replaced by the column default when
                        ' null.
                        If (oaKeyValue.Value.DataType Is GetType(System.String)) Then
                            'STRING
                            txtValue = povodi.DataRow(oaKeyValue.Key).ToString.Trim
                            'trim leading and trailing single quote
                            If (txtValue.StartsWith("'") AndAlso txtValue.EndsWith("'")) Then
                                txtValue = txtValue.Substring(1, txtValue.Length - 2)
                            End If
                            row(oaKeyValue.Key) = txtValue
                        Else
                            'OTHER TYPES (INT,DATEIME,DOUBLE,CURRENCY,...)
                            If Not TypeOf povodi.DataRow(oaKeyValue.Key) Is DBNull Then
                                row(oaKeyValue.Key) = povodi.DataRow(oaKeyValue.Key)
                            Else
                                row(oaKeyValue.Key) = oaKeyValue.Value.DefaultValue
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateHModATable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the tied node in table "k_uzel" by the connection's FeatureID and returns it
    ''' through node. If there is no tie, node keeps the value passed in, which the caller sets to
    ''' Nothing. TypeNo and Fraction are set to 1 for every connection.
    ''' </summary>
    Private Sub UpdateCatchConTable(ByVal povodi As IFeature, ByRef row As DataRow, ByRef node As IFeature)
        Try
            If povodi.ToConnection IsNot Nothing AndAlso povodi.ToConnection.FeatureID.Length > 0 Then
                node = unEdService.Table("k_uzel").Feature(povodi.ToConnection.FeatureID)
            End If
            If node IsNot Nothing Then
                row("NodeID") = node.sellaTiaID
            Else
                row("NodeID") = System.DBNull.Value
            End If
            row("TypeNo") = 1
            row("Fraction") = 1
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateCatchConTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-point line from the catchment centroid to the node's first vertex. Without a
    ''' node, the line goes to a point 10 units east of the centroid. The line is stored as a shape
    ''' record, and its shape-index entry is keyed by nrLink's OBJECTID, so the caller must set that
    ''' before calling.
    ''' </summary>
    Private Sub UpdateCatchConLink(ByVal povodi As IFeature, ByVal centroid As unEdPoint, ByVal node As IFeature, ByVal idxGridSize As Double, _
                                   ByRef nrLink As DataRow, _
                                   ByRef sDTCatchConLink As DataTable, _
                                   ByRef sDTCatchConLinkShapeIndex As DataTable)
        Try
            Dim CatchConID As Integer = nrLink("OBJECTID")
            'geometrie
            Dim list As List(Of unEdPoint) = New List(Of unEdPoint)
            list.Add(centroid)
            If node IsNot Nothing Then
                list.Add(node.GraphicObject.Vertex(0))
            Else
                list.Add(New unEdPoint(centroid.X + 10, centroid.Y, centroid.Z))
            End If
            ' ExtendsRefresh makes the new object's bounding box match its two points before the
            ' extents are written into the header.
            Dim link As IGraphicObject = unEdService.GetObjectFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, list)
            link.ExtendsRefresh() 'refresh bounding box
            Dim byteIndex As Integer = Nothing
            ' A 48-byte header plus 2 × 16 bytes for the two points gives exactly 80 bytes; shape
            ' type 3 is a polyline.
            Dim ashape As Byte() = New Byte(79) {}
            'geometry type
            SetIntegerToByteArray(3, byteIndex, ashape)
            'extends 8*4 =32
            SetDoubleToByteArray(link.Extends.Xmin, byteIndex, ashape)
            SetDoubleToByteArray(link.Extends.Ymin, byteIndex, ashape)
            SetDoubleToByteArray(link.Extends.Xmax, byteIndex, ashape)
            SetDoubleToByteArray(link.Extends.Ymax, byteIndex, ashape)
            ' NumParts 4
            SetIntegerToByteArray(1, byteIndex, ashape)
            ' NumPoints  4
            SetIntegerToByteArray(link.Vertexes.Count, byteIndex, ashape)
            ' Parts (NumParts * 4)
            SetIntegerToByteArray(0, byteIndex, ashape)
            For j As Integer = 0 To link.Vertexes.Count - 1
                'souradnice x,y
                SetDoubleToByteArray(link.Vertexes.Item(j).X, byteIndex, ashape)
                SetDoubleToByteArray(link.Vertexes.Item(j).Y, byteIndex, ashape)
            Next
            'update shape_length, shape
            nrLink("SHAPE") = ashape
            ' The length is measured on the same two points as the record; with no node it is 10.
            nrLink("SHAPE_Length") = LengthOfPolyline(list)
            '3. update shape index
            Dim rowsShapeIndex() As DataRow = sDTCatchConLinkShapeIndex.Select(String.Format("IndexedObjectId={0}", CatchConID))
            If rowsShapeIndex.Length > 0 Then
                'update shape index
                UpdateLineObjectShapeIndexTable(link, idxGridSize, rowsShapeIndex(0))
            Else
                'new entry in shape index
                Dim newrowShapeIndex As DataRow = sDTCatchConLinkShapeIndex.NewRow
                newrowShapeIndex("IndexedObjectId") = CatchConID
                UpdateLineObjectShapeIndexTable(link, idxGridSize, newrowShapeIndex)
                sDTCatchConLinkShapeIndex.Rows.Add(newrowShapeIndex)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateCatchConLink", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every row tied to a catchment: the runoff row, the connection row, the link row with
    ''' its shape index, then the catchment's own shape index and the row itself. Each key is read
    ''' before its row is deleted, because ADO.NET throws when the current values of a deleted row
    ''' are read.
    ''' </summary>
    Private Sub DeleteCatchment(ByVal povodi As IFeature, _
                                ByRef row As DataRow, _
                                ByRef sDTCatchmentShapeIndex As DataTable, _
                                ByRef sDTCatchCon As DataTable, _
                                ByRef sDTCatchConLink As DataTable, _
                                ByRef sDTCatchConLinkShapeIndex As DataTable, _
                                ByRef sDTHModA As DataTable)
        Try
            'hmota odvodnena
            Dim rows() As DataRow = sDTHModA.Select(String.Format("CatchID='{0}'", povodi.sellaTiaID))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If
            'catchment connection
            rows = sDTCatchCon.Select(String.Format("CatchID='{0}'", povodi.sellaTiaID))
            If rows.Length > 0 Then
                ' MUID is saved before Delete, since it is needed afterwards to find the link row.
                Dim CatchCon_MUID As Integer = CInt(rows(0).Item("MUID"))
                rows(0).Delete()
                rows = sDTCatchConLink.Select(String.Format("CatchConID={0}", CatchCon_MUID))
                If rows.Length > 0 Then
                    ' The link's OBJECTID is saved before Delete, since it is the key of the
                    ' link's shape-index row.
                    Dim CatchConLink_ID As Integer = CInt(rows(0).Item("OBJECTID"))
                    rows(0).Delete()
                    rows = sDTCatchConLinkShapeIndex.Select(String.Format("IndexedObjectId={0}", CatchConLink_ID))
                    If rows.Length > 0 Then
                        rows(0).Delete()
                    End If
                End If
            End If
            'shape index
            rows = sDTCatchmentShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If
            ' row is deleted last because its OBJECTID was needed to find the shape-index entry.
            row.Delete()
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteCatchment", ex, "")
        End Try
    End Sub

#End Region

#Region "point inflow"

    ''' <summary>
    ''' Synchronizes the load-allocation table and its shape index with the node-inflow features.
    ''' Both tables are loaded through adapters, changed in memory, and written back by the
    ''' adapters' Update calls at the end.
    ''' </summary>
    Private Sub SavePointInflowToLoadAllocation(ByVal dbCon As OleDb.OleDbConnection, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            ' Only enabled features with SUB_TYPE=1 and c_kategorie=1 are exported. If none match,
            ' no table is loaded, unless disabled features are to be removed.
            Dim uzlovy_vtoky As List(Of IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures("ENABLED=True and SUB_TYPE=1 and c_kategorie=1")
            ' The tables are touched when enabled features exist, or during synchronization, so
            ' that rows of disabled features can still be removed when nothing is enabled.
            If uzlovy_vtoky IsNot Nothing AndAlso (uzlovy_vtoky.Count > 0 OrElse boolSynchronization = True) Then
                'ms_LALoadAlloc 
                Dim idxGridSize As Double = GetSpatialIndexGridSize(dbCon, "ms_LALoadAlloc")
                'create and fill datatable with ms_LALoadAlloc
                Dim sDTLoadAlloc As DataTable = Nothing
                Dim sDTLoadAllocdta As OleDbDataAdapter = Nothing
                ' Each DataTable is filled together with its adapter, and the same adapter later
                ' writes the changes back.
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_LALoadAlloc order by OBJECTID", sDTLoadAlloc, sDTLoadAllocdta)
                'create and fill table with ms_LALoadAlloc_SHAPE_Index 
                Dim sDTLoadAllocShapeIndex As DataTable = Nothing
                Dim sDTLoadAllocdtaShapeIndex As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_LALoadAlloc_SHAPE_Index order by IndexedObjectId", sDTLoadAllocShapeIndex, sDTLoadAllocdtaShapeIndex)
                'synchronizace
                If boolSynchronization = True Then
                    'vyhledani neaktivnich (ENABLED=false AND sub_type=1 AND c_kategorie=1) uzlovych vtoku (povrch)
                    Dim uzlovy_vtoky_disabled As List(Of IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures("ENABLED=False and SUB_TYPE=1 and c_kategorie=1")
                    ' A disabled feature's row is found by MUID matching its sellaTiaID, and is
                    ' deleted together with its shape-index entry.
                    If uzlovy_vtoky_disabled IsNot Nothing AndAlso uzlovy_vtoky_disabled.Count > 0 Then
                        For j As Integer = 0 To uzlovy_vtoky_disabled.Count - 1
                            'vyhledani stejne hodnoty klice MUID/unEdId v tabulce  
                            Dim rows() As DataRow = sDTLoadAlloc.Select(String.Format("MUID='{0}'", uzlovy_vtoky_disabled(j).sellaTiaID))
                            If rows.Length > 0 Then
                                DeleteLoadAlloc(uzlovy_vtoky_disabled(j), rows(0), sDTLoadAllocShapeIndex)
                            End If
                        Next
                    End If
                End If
                ' With no enabled features idxProgress is -1, so the loop is skipped and only the
                ' deletions are saved.
                Dim idxProgress As Integer = uzlovy_vtoky.Count - 1
                Dim idxProgressPercent As Integer = 0
                unEdService.ProgressValue(idxProgressPercent)
                For i As Integer = 0 To idxProgress
                    ' Progress is reported only when the rounded percentage changes. With 4
                    ' features the values are 0, 25, 50 and 75; 100 is never sent from inside the
                    ' loop.
                    If CInt(100 * i / (idxProgress + 1)) <> idxProgressPercent Then
                        idxProgressPercent = CInt(100 * i / (idxProgress + 1))
                        unEdService.ProgressValue(idxProgressPercent)
                    End If
                    ' An existing row with the same MUID is updated; otherwise a new row is
                    ' inserted.
                    Dim rows() As DataRow = sDTLoadAlloc.Select(String.Format("MUID='{0}'", uzlovy_vtoky(i).sellaTiaID))
                    If rows.Length > 0 Then
                        UpdateLoadAlloc(uzlovy_vtoky(i), idxGridSize, rows(0), sDTLoadAllocShapeIndex, sOptionalAttributes)
                    Else
                        InsertNewLoadAlloc(uzlovy_vtoky(i), idxGridSize, sDTLoadAlloc, sDTLoadAllocShapeIndex, sOptionalAttributes)
                    End If
                Next
                Try
                    ' A failing Update is logged, and AcceptChanges does not run.
                    ' The shape index save is still attempted independently.
                    sDTLoadAllocdta.Update(sDTLoadAlloc)
                    sDTLoadAlloc.AcceptChanges()
                Catch ex As Exception
                    GlobalWriteError("unEdExportMikeUrban:SavePointInflowToLoadAllocation", ex, "")
                End Try
                Try
                    sDTLoadAllocdtaShapeIndex.Update(sDTLoadAllocShapeIndex)
                    sDTLoadAllocShapeIndex.AcceptChanges()
                Catch ex As Exception
                    GlobalWriteError("unEdExportMikeUrban:SavePointInflowToLoadAllocation", ex, "")
                End Try
                ' The tables and adapters are disposed only on this path, after both save
                ' attempts.
                sDTLoadAlloc.Dispose()
                sDTLoadAlloc = Nothing
                sDTLoadAllocdta.Dispose()
                sDTLoadAllocdta = Nothing
                sDTLoadAllocShapeIndex.Dispose()
                sDTLoadAllocShapeIndex = Nothing
                sDTLoadAllocdtaShapeIndex.Dispose()
                sDTLoadAllocdtaShapeIndex = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SavePointInflowToLoadAllocation", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a load-allocation row. OBJECTID, which is MAX+1 or 1 on an empty table, and MUID are
    ''' set before UpdateLoadAlloc because the shape-index entry is keyed by OBJECTID. The row is
    ''' added after being filled, so the next insert sees it in MAX.
    ''' </summary>
    Private Sub InsertNewLoadAlloc(ByVal uzlovy_vtok As IFeature, ByVal idxGridSize As Double, ByRef sDTLoadAlloc As DataTable, ByRef sDTLoadAllocShapeIndex As DataTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim NetID As Integer = 1
            Dim LoadedAllocrow As DataRow = sDTLoadAlloc.NewRow
            If Not IsDBNull(sDTLoadAlloc.Compute("MAX(OBJECTID)", "")) Then
                NetID = CInt(sDTLoadAlloc.Compute("MAX(OBJECTID)", "")) + 1
            End If
            LoadedAllocrow("OBJECTID") = NetID
            LoadedAllocrow("MUID") = uzlovy_vtok.sellaTiaID
            UpdateLoadAlloc(uzlovy_vtok, idxGridSize, LoadedAllocrow, sDTLoadAllocShapeIndex, sOptionalAttributes)
            sDTLoadAlloc.Rows.Add(LoadedAllocrow)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewLoadAlloc", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a load-allocation row from a node-inflow feature. The point geometry and its
    ''' shape-index entry are written only when ExpSynch_PointInflowTopo is set.
    ''' </summary>
    Private Sub UpdateLoadAlloc(ByVal uzlovy_vtok As IFeature, ByVal idxGridSize As Double, _
                                ByRef row As DataRow, _
                                ByRef sDTLoadAllocShapeIndex As DataTable, _
                                ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            '1. update attributes in hydraulic model Runoff layer
            'WaterLoad
            If (Not uzlovy_vtok.DataRow("q_konst").GetType() Is GetType(System.DBNull)) Then
                row("WaterLoad") = uzlovy_vtok.DataRow("q_konst")
            Else
                row("WaterLoad") = System.DBNull.Value
            End If
            'MOUSENodeID
            If uzlovy_vtok.ToConnection IsNot Nothing AndAlso uzlovy_vtok.ToConnection.IsValid Then
                row("MOUSENodeID") = uzlovy_vtok.ToConnection.FeatureID
            Else
                row("MOUSENodeID") = System.DBNull.Value
            End If
            'Description
            If (Not uzlovy_vtok.DataRow("poznamka").GetType() Is GetType(System.DBNull)) Then
                ' Description is left as it was when poznamka is null.
                row("Description") = uzlovy_vtok.DataRow("poznamka").ToString.Trim
            End If
            ''optional attributes
            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                'projiti vsech atributu ve slovniku
                For Each oaKeyValue As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                    If uzlovy_vtok.Parent.DataTable.Columns.Contains(oaKeyValue.Key) AndAlso row.Table.Columns.Contains(oaKeyValue.Key) Then
                        'vyjimka - v Aquaportal = NodeNet.ID, v hydraulickem modelu = Load_Alloc.MUID
                        If Not String.Equals(oaKeyValue.Key, "MUID") Then
                            If oaKeyValue.Value.DataType Is GetType(System.String) Then
                                'STRING
                                row(oaKeyValue.Key) = uzlovy_vtok.DataRow(oaKeyValue.Key).ToString.Trim
                            Else
                                'OTHER TYPES (INT,DATEIME,DOUBLE,CURRENCY,...)
                                If Not TypeOf uzlovy_vtok.DataRow(oaKeyValue.Key) Is DBNull Then
                                    row(oaKeyValue.Key) = uzlovy_vtok.DataRow(oaKeyValue.Key)
                                Else
                                    row(oaKeyValue.Key) = oaKeyValue.Value.DefaultValue
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            '2. update spatial elements
            If ExpSynch_PointInflowTopo Then
                'geometrie 
                Dim byteIndex As Integer = Nothing
                ' A point record is 20 bytes: 4 for shape type 1, then 8 each for X and Y, taken
                ' from the feature's first vertex.
                Dim ashape As Byte() = New Byte(19) {}
                'geometry type
                SetIntegerToByteArray(1, byteIndex, ashape)
                'coordinates
                SetDoubleToByteArray(uzlovy_vtok.GraphicObject.Vertexes(0).X, byteIndex, ashape)
                SetDoubleToByteArray(uzlovy_vtok.GraphicObject.Vertexes(0).Y, byteIndex, ashape)
                row("SHAPE") = ashape

                '3. update shape index
                Dim rowsShapeIndex() As DataRow = sDTLoadAllocShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
                If rowsShapeIndex.Length > 0 Then
                    'update shape index
                    UpdatePointObjectShapeIndexTable(uzlovy_vtok, idxGridSize, rowsShapeIndex(0))
                Else
                    'new entry in shape index
                    Dim newrowShapeIndex As DataRow = sDTLoadAllocShapeIndex.NewRow
                    newrowShapeIndex("IndexedObjectId") = row("OBJECTID")
                    UpdatePointObjectShapeIndexTable(uzlovy_vtok, idxGridSize, newrowShapeIndex)
                    sDTLoadAllocShapeIndex.Rows.Add(newrowShapeIndex)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateLoadAlloc", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the shape-index entry first, because row("OBJECTID") cannot be read once row.Delete
    ''' has run.
    ''' </summary>
    Private Sub DeleteLoadAlloc(ByVal uzlovy_vtok As IFeature, ByRef row As DataRow, ByRef sDTLoadAllocShapeIndex As DataTable)
        Try
            'update shape index
            Dim rows() As DataRow = sDTLoadAllocShapeIndex.Select(String.Format("IndexedObjectId={0}", row("OBJECTID")))
            If rows.Length > 0 Then
                rows(0).Delete()
            End If
            row.Delete()
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteLoadAlloc", ex, "")
        End Try
    End Sub

#End Region

End Module
