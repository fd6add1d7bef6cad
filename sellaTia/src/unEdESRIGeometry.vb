''' <summary>
''' Converts between the program's graphic objects and ESRI shape geometry records. Each record is a
''' 4-byte shape type followed by the shapefile layout: extents, part and vertex counts, part start
''' indexes, XY pairs, and optionally a Z range with one Z per vertex. Encoding only ever writes the
''' Z variants (types 11, 13 and 15), while decoding accepts the plain, Z and M variants of point,
''' polyline, polygon and multipoint. Every field passes through the four Get/Set helpers, which
''' share a ByRef position cursor, so fields must be visited in exact layout order. Failures are
''' logged through GlobalWriteError instead of reaching the caller.
''' </summary>
Module unEdESRIGeometry
    ''' <summary>
    ''' Picks the encoder from the object's type. A null object or a caught exception ends at the
    ''' final Return Nothing, while an unmatched type returns an empty array, so callers can tell
    ''' the two cases apart.
    ''' </summary>
    Public Function GetESRIByteArrayFromGraphicObject(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            If Not (graphic_object Is Nothing) Then
                Select Case graphic_object.Type
                    ' Points, markers and text all become a PointZ record, and only their first
                    ' vertex is encoded.
                    Case TypeLib.enumGraphicObjectType.POINT, TypeLib.enumGraphicObjectType.enumMarker, TypeLib.enumGraphicObjectType.enumText
                        Return GetByteArrayFromPoint(graphic_object)
                    Case TypeLib.enumGraphicObjectType.UsekObjekt, TypeLib.enumGraphicObjectType.LINESTRING3D
                        Return GetByteArrayFromEdge(graphic_object)
                    Case TypeLib.enumGraphicObjectType.enumPolygon, TypeLib.enumGraphicObjectType.ELLIPSE
                        Return GetByteArrayFromRegion(graphic_object)
                    Case Else
                        Return New Byte() {}
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetESRIByteArrayFromGraphicObject", ex, "", "unEd")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a fixed 36-byte PointZ record: the 4-byte type 11, then X, Y, Z and M at 8 bytes each
    ''' (4 + 4×8 = 36). An object with no vertex throws on Item(0), and the caller gets an empty
    ''' array.
    ''' </summary>
    Private Function GetByteArrayFromPoint(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            Dim byte_array(35) As Byte
            Dim position As Integer = 0
            ' Each helper advances position by the size it wrote, so the type code has to be
            ' written first.
            SetIntegerToByteArray(11, position, byte_array)
            SetDoubleToByteArray(graphic_object.Vertexes.Item(0).X, position, byte_array)
            SetDoubleToByteArray(graphic_object.Vertexes.Item(0).Y, position, byte_array)
            SetDoubleToByteArray(graphic_object.Vertexes.Item(0).Z, position, byte_array)
            ' M has no source value here and is written as 0 to complete the record.
            SetDoubleToByteArray(0, position, byte_array)

            Return byte_array
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetByteArrayFromPoint", ex, "", "unEd")
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Flattens the object's own vertex list and its extra parts into one vertex array with start
    ''' offsets, then writes a PolylineZ record (type 13) with the Z section but no M section.
    ''' </summary>
    Private Function GetByteArrayFromEdge(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            Dim position As Integer = 0
            ' The code treats NumberOfParts as the count of Part() children, separate from the
            ' object's own vertex list.
            Dim n_parts As Integer = graphic_object.NumberOfParts
            Dim part_indexes(n_parts) As Integer
            Dim n_vertexes As Integer = graphic_object.NumberOfVertexes
            ' Parts are included only when there are more than one; with 0 or 1, only the object's
            ' own vertices are encoded.
            If n_parts > 1 Then
                For i As Integer = 0 To n_parts - 1
                    n_vertexes += +(graphic_object.Part(i).NumberOfVertexes)
                Next
            End If
            ' Sized for all vertices combined. Example: 3 own vertices plus parts of 2 and 4 gives
            ' n_vertexes 9 and indexes 0..8.
            Dim vertexes((n_vertexes - 1)) As TypeLib.unEdPoint
            If n_parts > 1 Then
                position = 0
                part_indexes(0) = position
                Dim points As TypeLib.unEdPoint() = graphic_object.Vertexes.ToArray
                Array.Copy(points, 0, vertexes, position, points.Length)
                position += points.Length
                ' Runs n_parts times and appends Part(i-1) after the earlier vertices, recording
                ' where it starts. With the example above, part_indexes becomes {0, 3, 5}.
                For i As Integer = 1 To n_parts
                    part_indexes(i) = position
                    points = graphic_object.Part(i - 1).Vertexes.ToArray
                    Array.Copy(points, 0, vertexes, position, points.Length)
                    position += points.Length
                Next
                ' The object's own vertex list now counts as a part, so the header and index table
                ' cover n_parts + 1 entries (3 in the example).
                n_parts += 1
            Else
                part_indexes(0) = 0
                ' Replaces the preallocated array with the object's own vertices, so n_vertexes
                ' must match this list's length for the writes below to stay in range.
                vertexes = graphic_object.Vertexes.ToArray
            End If

            ' Header of 44 bytes (type 4, box 32, two counts 8), 4 per part index, 16 per XY pair,
            ' 16 for the Z range and 8 per Z. Example: 3 parts and 9 vertices give 44 + 12 + 144 +
            ' 16 + 72 = 288 bytes.
            Dim byte_array(44 + 4 * (n_parts) + 16 * n_vertexes + 16 + 8 * n_vertexes - 1) As Byte

            ' Seeds the Z range from the first vertex. An empty vertex list throws here, and the
            ' method returns an empty array.
            Dim z_min As Double = vertexes(0).Z
            Dim z_max As Double = vertexes(0).Z
            position = 0
            SetIntegerToByteArray(13, position, byte_array)
            ' The bounding box comes from the object's stored Extends, not from the vertices being
            ' written.
            SetDoubleToByteArray(graphic_object.Extends.Xmin, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Ymin, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Xmax, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Ymax, position, byte_array)
            SetIntegerToByteArray(n_parts, position, byte_array)
            SetIntegerToByteArray(n_vertexes, position, byte_array)
            ' Writes exactly n_parts indexes, so a count of 0 leaves no index table, which matches
            ' the size computed above.
            For i As Integer = 0 To n_parts - 1
                SetIntegerToByteArray(part_indexes(i), position, byte_array)
            Next
            ' The Z range is gathered during the XY pass because the layout puts zmin and zmax
            ' before the per-vertex Z values.
            For i As Integer = 0 To n_vertexes - 1
                SetDoubleToByteArray(vertexes(i).X, position, byte_array)
                SetDoubleToByteArray(vertexes(i).Y, position, byte_array)
                If z_min > vertexes(i).Z Then
                    z_min = vertexes(i).Z
                End If
                If z_max < vertexes(i).Z Then
                    z_max = vertexes(i).Z
                End If
            Next
            ' The Z range follows all XY pairs, and the Z values follow it in the same vertex
            ' order.
            SetDoubleToByteArray(z_min, position, byte_array)
            SetDoubleToByteArray(z_max, position, byte_array)
            For i As Integer = 0 To n_vertexes - 1
                SetDoubleToByteArray(vertexes(i).Z, position, byte_array)
            Next

            Return byte_array
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetByteArrayFromEdge", ex, "", "unEd")
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Same flattening and byte layout as GetByteArrayFromEdge, but with type 15 (PolygonZ). The
    ''' own vertex list becomes the first ring and each Part() child a following ring.
    ''' </summary>
    Private Function GetByteArrayFromRegion(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            Dim position As Integer = 0
            Dim n_parts As Integer = graphic_object.NumberOfParts
            Dim part_indexes(n_parts) As Integer
            Dim n_vertexes As Integer = graphic_object.NumberOfVertexes
            ' With fewer than two parts, Part() children are left out and only the object's own
            ' ring is written.
            If n_parts > 1 Then
                For i As Integer = 0 To n_parts - 1
                    n_vertexes += +(graphic_object.Part(i).NumberOfVertexes)
                Next
            End If
            Dim vertexes((n_vertexes - 1)) As TypeLib.unEdPoint
            If n_parts > 1 Then
                position = 0
                part_indexes(0) = position
                Dim points As TypeLib.unEdPoint() = graphic_object.Vertexes.ToArray
                Array.Copy(points, 0, vertexes, position, points.Length)
                position += points.Length
                For i As Integer = 1 To n_parts
                    part_indexes(i) = position
                    points = graphic_object.Part(i - 1).Vertexes.ToArray
                    Array.Copy(points, 0, vertexes, position, points.Length)
                    position += points.Length
                Next
                ' Counts the object's own ring as a part, to match the part_indexes entries filled
                ' above.
                n_parts += 1
            Else
                part_indexes(0) = 0
                vertexes = graphic_object.Vertexes.ToArray
            End If

            Dim byte_array(44 + 4 * (n_parts) + 16 * n_vertexes + 16 + 8 * n_vertexes - 1) As Byte

            Dim z_min As Double = vertexes(0).Z
            Dim z_max As Double = vertexes(0).Z
            position = 0
            ' Type 15 tells the decoder to read a Z section. An ellipse is written as a polygon,
            ' and GetRegionFromByteArray turns it back into an ellipse only when it has exactly 2
            ' vertices.
            SetIntegerToByteArray(15, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Xmin, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Ymin, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Xmax, position, byte_array)
            SetDoubleToByteArray(graphic_object.Extends.Ymax, position, byte_array)
            SetIntegerToByteArray(n_parts, position, byte_array)
            SetIntegerToByteArray(n_vertexes, position, byte_array)
            For i As Integer = 0 To n_parts - 1
                SetIntegerToByteArray(part_indexes(i), position, byte_array)
            Next
            For i As Integer = 0 To n_vertexes - 1
                SetDoubleToByteArray(vertexes(i).X, position, byte_array)
                SetDoubleToByteArray(vertexes(i).Y, position, byte_array)
                If z_min > vertexes(i).Z Then
                    z_min = vertexes(i).Z
                End If
                If z_max < vertexes(i).Z Then
                    z_max = vertexes(i).Z
                End If
            Next
            SetDoubleToByteArray(z_min, position, byte_array)
            SetDoubleToByteArray(z_max, position, byte_array)
            For i As Integer = 0 To n_vertexes - 1
                SetDoubleToByteArray(vertexes(i).Z, position, byte_array)
            Next

            Return byte_array
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetByteArrayFromRegion", ex, "", "unEd")
            Return New Byte() {}
        End Try
    End Function


    ''' <summary>
    ''' Reads the leading shape type and hands the whole array to the matching decoder, which starts
    ''' again at offset 4. Arrays of 3 bytes or fewer, unlisted codes and caught exceptions (a null
    ''' array, for example) all return Nothing.
    ''' </summary>
    Public Function GetGraphicObjectFromESRIByteArray(ByVal byte_array() As Byte) As clsGraphicObject
        Try
            Dim graphic_object As TypeLib.IGraphicObject = Nothing
            If byte_array.Length > 3 Then
                Dim position As Integer = 0
                Dim shape_type As Integer = GetIntegerFromByteArray(position, byte_array)
                Select Case shape_type
                    ' These codes, and any code not listed, leave graphic_object as Nothing.
                    Case 0, 2, 4, 6, 7, 12, 14, 22, 24, 31
                    Case 1, 11, 21                                  'Point or PointZ, PointM
                        graphic_object = GetPointFromByteArray(shape_type, byte_array)
                    Case 3, 13, 23                                  'Polyline, PolylineZ, PolylineM
                        graphic_object = GetEdgeFromByteArray(shape_type, byte_array)
                    Case 5, 15, 25                                  'Polygon, PolygonZ, PolygonM
                        graphic_object = GetRegionFromByteArray(shape_type, byte_array)
                    Case 8, 18, 28                                  'MultiPoint, MultiPointZ, MultiPointM, 
                        graphic_object = GetMultiPointFromByteArray(shape_type, byte_array)
                End Select
            End If

            Return CType(graphic_object, clsGraphicObject)
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetGraphicObjectFromESRIByteArray", ex, "", "unEd")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads X and Y from offset 4 into a marker. For types 11 and 21 the third double is stored as
    ''' Z, and any later value is ignored. On an error the marker is returned with whatever was set
    ''' before the failure.
    ''' </summary>
    Private Function GetPointFromByteArray(ByVal shape_type As Integer, ByVal byte_array() As Byte) As clsGraphicObject
        Dim graphic_object As TypeLib.IGraphicObject = New clsGraphicObject(TypeLib.enumGraphicObjectType.enumMarker)
        Try
            Dim xw As New TypeLib.unEdPoint

            Dim position As Integer = 4
            xw.X = GetDoubleFromByteArray(position, byte_array)
            xw.Y = GetDoubleFromByteArray(position, byte_array)
            If shape_type > 1 Then
                xw.Z = GetDoubleFromByteArray(position, byte_array)
                'm is not used
            End If
            ' Overwrites a vertex the constructor may already have created, so the point always
            ' ends up at index 0 whether or not one existed.
            If graphic_object.Vertexes.Count > 0 Then
                graphic_object.Vertex(0) = xw
            Else
                graphic_object.VertexAdd(xw)
            End If

            ' Point records carry no bounding box, so the extents are recomputed from the single
            ' vertex.
            graphic_object.ExtendsRefresh()
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetPointFromByteArray", ex, "", "unEd")
        End Try
        Return CType(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' Rebuilds a line object. The first part fills the object's own vertices and each further part
    ''' becomes a child object. On an error the partly built object is still returned.
    ''' </summary>
    Private Function GetEdgeFromByteArray(ByVal shape_type As Integer, ByVal byte_array() As Byte) As clsGraphicObject
        Dim graphic_object As TypeLib.IGraphicObject = New clsGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt)
        Try
            Dim position As Integer = 4
            ' Copies the 32-byte header box, which moves position from 4 to 36, ahead of the part
            ' and vertex counts.
            graphic_object.Extends.Copy(GetExtendsFromByteArray(position, byte_array))
            Dim n_parts As Integer = GetIntegerFromByteArray(position, byte_array)
            Dim n_vertexes As Integer = GetIntegerFromByteArray(position, byte_array)
            ' Validates the counts before any array is sized from them. A failure jumps to the
            ' Catch, and the returned object then holds only the extents.
            CheckCounts(n_parts, n_vertexes, position, byte_array)
            Dim part_indexes(n_parts - 1) As Integer
            For i As Integer = 0 To n_parts - 1
                part_indexes(i) = GetIntegerFromByteArray(position, byte_array)
            Next
            ' Rejects indexes before the vertices are read, so the part slicing below stays inside
            ' the vertex array.
            CheckPartIndexes(part_indexes, n_vertexes)
            Dim vertexes() As TypeLib.unEdPoint
            ReDim vertexes(n_vertexes - 1)
            For i As Integer = 0 To n_vertexes - 1
                vertexes(i).X = GetDoubleFromByteArray(position, byte_array)
                vertexes(i).Y = GetDoubleFromByteArray(position, byte_array)
            Next
            ' Types 13 and 23 read the trailing range and per-vertex values into Z; for type 3 Z
            ' is never set.
            If shape_type > 3 Then
                ' The range values are read only to move the cursor past them and are not
                ' otherwise used.
                Dim z_min As Double = GetDoubleFromByteArray(position, byte_array)
                Dim z_max As Double = GetDoubleFromByteArray(position, byte_array)
                For i As Integer = 0 To n_vertexes - 1
                    vertexes(i).Z = GetDoubleFromByteArray(position, byte_array)
                    'm is not used
                Next
            End If

            ' Slices the flat array at the part indexes. Example: indexes {0, 3, 5} over 9
            ' vertices give parts of 3, 2 and 4 vertices.
            If n_parts > 1 Then
                Dim xw_part() As TypeLib.unEdPoint
                For i As Integer = 0 To n_parts - 1
                    If i < n_parts - 1 Then
                        ReDim xw_part(part_indexes(i + 1) - part_indexes(i) - 1)
                    Else
                        ' The last part runs from its start index to the end of the vertex array.
                        ' Equal neighbouring indexes give an empty part.
                        ReDim xw_part(vertexes.Length - part_indexes(i) - 1)
                    End If
                    Array.Copy(vertexes, part_indexes(i), xw_part, 0, xw_part.Length)
                    If i = 0 Then
                        ' The first part becomes the object's own vertex list, matching the
                        ' encoder, which writes that list first. Child parts get their own
                        ' refreshed extents, but the parent keeps the header box.
                        graphic_object.Vertexes = xw_part.ToList
                    Else
                        Dim part As clsGraphicObject = New clsGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt)
                        part.Vertexes = xw_part.ToList
                        part.ExtendsRefresh()
                        graphic_object.PartAdd(part)
                    End If
                Next
            Else
                ' With 0 or 1 part, every vertex goes into the object's own list and the index
                ' table is not used.
                graphic_object.Vertexes = vertexes.ToList
            End If

        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetEdgeFromByteArray", ex, "", "unEd")
        End Try
        Return CType(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' Rebuilds a polygon the same way as GetEdgeFromByteArray. A record with exactly 2 vertices
    ''' becomes an ellipse instead, which completes the round trip of ellipses written by
    ''' GetByteArrayFromRegion.
    ''' </summary>
    Private Function GetRegionFromByteArray(ByVal shape_type As Integer, ByVal byte_array() As Byte) As clsGraphicObject
        Dim graphic_object As TypeLib.IGraphicObject = Nothing
        Try

            Dim position As Integer = 4
            Dim extends As TypeLib.IExtends = GetExtendsFromByteArray(position, byte_array)
            Dim n_parts As Integer = GetIntegerFromByteArray(position, byte_array)
            Dim n_vertexes As Integer = GetIntegerFromByteArray(position, byte_array)
            ' The object type depends on the vertex count, which follows the box, so the box is
            ' held in a local and copied once the object exists.
            If n_vertexes = 2 Then
                graphic_object = New clsGraphicObject(TypeLib.enumGraphicObjectType.ELLIPSE)
            Else
                graphic_object = New clsGraphicObject(TypeLib.enumGraphicObjectType.enumPolygon)
            End If
            graphic_object.Extends.Copy(extends)
            CheckCounts(n_parts, n_vertexes, position, byte_array)
            Dim part_indexes(n_parts - 1) As Integer
            For i As Integer = 0 To n_parts - 1
                part_indexes(i) = GetIntegerFromByteArray(position, byte_array)
            Next
            CheckPartIndexes(part_indexes, n_vertexes)
            Dim vertexes() As TypeLib.unEdPoint
            ReDim vertexes(n_vertexes - 1)
            For i As Integer = 0 To n_vertexes - 1
                vertexes(i).X = GetDoubleFromByteArray(position, byte_array)
                vertexes(i).Y = GetDoubleFromByteArray(position, byte_array)
            Next
            ' Types 15 and 25 carry the trailing value section that is read into Z.
            If shape_type > 5 Then
                Dim z_min As Double = GetDoubleFromByteArray(position, byte_array)
                Dim z_max As Double = GetDoubleFromByteArray(position, byte_array)
                For i As Integer = 0 To n_vertexes - 1
                    vertexes(i).Z = GetDoubleFromByteArray(position, byte_array)
                    'm is not used
                Next
            End If

            If n_parts > 1 Then
                Dim xw_part() As TypeLib.unEdPoint
                For i As Integer = 0 To n_parts - 1
                    If i < n_parts - 1 Then
                        ReDim xw_part(part_indexes(i + 1) - part_indexes(i) - 1)
                    Else
                        ReDim xw_part(vertexes.Length - part_indexes(i) - 1)
                    End If
                    Array.Copy(vertexes, part_indexes(i), xw_part, 0, xw_part.Length)
                    If i = 0 Then
                        graphic_object.Vertexes = xw_part.ToList
                    Else
                        Dim part As clsGraphicObject = New clsGraphicObject(TypeLib.enumGraphicObjectType.enumPolygon)
                        part.Vertexes = xw_part.ToList
                        part.ExtendsRefresh()
                        graphic_object.PartAdd(part)
                    End If
                Next
            Else
                graphic_object.Vertexes = vertexes.ToList
            End If

        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetRegionFromByteArray", ex, "", "unEd")
        End Try
        Return CType(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' Reads a multipoint record, which has no part table, into a single marker holding every
    ''' point. Types 18 and 28 also fill Z from the trailing section.
    ''' </summary>
    Private Function GetMultiPointFromByteArray(ByVal shape_type As Integer, ByVal byte_array() As Byte) As clsGraphicObject
        Dim graphic_object As TypeLib.IGraphicObject = New clsGraphicObject(TypeLib.enumGraphicObjectType.enumMarker)
        Try
            Dim position As Integer = 4
            graphic_object.Extends.Copy(GetExtendsFromByteArray(position, byte_array))
            Dim n_vertexes As Integer = GetIntegerFromByteArray(position, byte_array)
            ' Passes 0 parts, so the check only requires 16 bytes per point after the count.
            CheckCounts(0, n_vertexes, position, byte_array)

            Dim vertexes(n_vertexes - 1) As TypeLib.unEdPoint
            For i As Integer = 0 To n_vertexes - 1
                vertexes(i).X = GetDoubleFromByteArray(position, byte_array)
                vertexes(i).Y = GetDoubleFromByteArray(position, byte_array)
            Next
            If shape_type > 8 Then
                Dim z_min As Double = GetDoubleFromByteArray(position, byte_array)
                Dim z_max As Double = GetDoubleFromByteArray(position, byte_array)
                For i As Integer = 0 To n_vertexes - 1
                    vertexes(i).Z = GetDoubleFromByteArray(position, byte_array)
                    'm is not used
                Next
            End If

            graphic_object.Vertexes = vertexes.ToList

        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetMultiPointFromByteArray", ex, "", "unEd")
        End Try
        Return CType(graphic_object, clsGraphicObject)
    End Function


    ''' <summary>
    ''' Throws if a count is negative or if the part indexes plus XY pairs would run past the end of
    ''' the array. Long arithmetic keeps huge counts from overflowing Integer. Example: with 100
    ''' bytes left, 1 part and 6 vertices need 4 + 96 = 100 and pass, while 7 vertices need 116 and
    ''' fail. The Z section is not included in this check.
    ''' </summary>
    Private Sub CheckCounts(ByVal n_parts As Integer, ByVal n_vertexes As Integer, ByVal position As Integer, ByVal byte_array() As Byte)
        If n_parts < 0 OrElse n_vertexes < 0 OrElse 4L * n_parts + 16L * n_vertexes > CLng(byte_array.Length) - position Then
            Throw New ArgumentException("Part or vertex count exceeds the geometry data.")
        End If
    End Sub

    ''' <summary>
    ''' Each index must lie between 0 and n_vertexes inclusive and must not be smaller than the one
    ''' before it. An index equal to n_vertexes is allowed and yields an empty final part.
    ''' </summary>
    Private Sub CheckPartIndexes(ByVal part_indexes() As Integer, ByVal n_vertexes As Integer)
        For i As Integer = 0 To part_indexes.Length - 1
            If part_indexes(i) < 0 OrElse part_indexes(i) > n_vertexes OrElse (i > 0 AndAlso part_indexes(i) < part_indexes(i - 1)) Then
                Throw New ArgumentException("Part index is out of range.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads four doubles in the order Xmin, Ymin, Xmax, Ymax, which matches the order the encoders
    ''' write them, and advances position by 32.
    ''' </summary>
    Private Function GetExtendsFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As clsExtends
        Dim extends As TypeLib.IExtends = New clsExtends
        Try
            extends.Xmin = GetDoubleFromByteArray(position, byte_array)
            extends.Ymin = GetDoubleFromByteArray(position, byte_array)
            extends.Xmax = GetDoubleFromByteArray(position, byte_array)
            extends.Ymax = GetDoubleFromByteArray(position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetExtendsFromByteArray", ex, "", "unEd")
        End Try
        Return CType(extends, clsExtends)
    End Function

    ''' <summary>
    ''' Marshals the value through a 4-byte unmanaged buffer into the array at position, in the
    ''' platform's native byte order. The buffer is freed in Finally, and if the copy fails the
    ''' error is logged and position is not advanced.
    ''' </summary>
    Private Sub SetIntegerToByteArray(ByVal value As Integer, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, ptr, False)
            System.Runtime.InteropServices.Marshal.Copy(ptr, byte_array, position, 4)
            position += 4
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:SetIntegerToByteArray", ex, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try
    End Sub

    ''' <summary>
    ''' The 8-byte counterpart of SetIntegerToByteArray, used for every coordinate and extent value.
    ''' </summary>
    Private Sub SetDoubleToByteArray(ByVal value As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, ptr, False)
            System.Runtime.InteropServices.Marshal.Copy(ptr, byte_array, position, 8)
            position += 8
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:SetDoubleToByteArray", ex, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try
    End Sub

    ''' <summary>
    ''' Copies 4 bytes at position into unmanaged memory and reads them back as an Integer. A read
    ''' past the end of the array logs an error, leaves position unchanged and returns 0.
    ''' </summary>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As Integer
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Dim value As Integer = 0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 4)
            position += 4
            value = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Integer)), Integer)
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetIntegerFromByteArray", ex, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Copies 8 bytes at position and reads them back as a Double. Like the Integer reader, a
    ''' failed read logs an error, returns 0 and leaves position unchanged, so later fields in the
    ''' same record also come back as 0.
    ''' </summary>
    Private Function GetDoubleFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As Double
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Dim value As Double = 0
        Try
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 8)
            position += 8
            value = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Double)), Double)
        Catch ex As Exception
            GlobalWriteError("unEdESRIGeometry:GetDoubleFromByteArray", ex, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
        End Try
        Return value
    End Function
End Module
