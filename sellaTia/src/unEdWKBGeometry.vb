' Converts graphic objects to WKB byte arrays and back. Points are written as a PointZ or a
' MultiPointZ, edges as a LineStringZ or a MultiLineStringZ, and regions as a PolygonZ with one
' ring per part. One extra trailing byte carries the object type. Reading starts in
' GetGraphicObjectFromWKBByteArray, which reads the order marker and type code and passes simple
' geometries to the point, edge and region readers. For multi-geometries and collections it calls
' itself for each member and folds the members into the first one as vertexes or parts. Every read
' and write moves a ByRef position forward through small Get/Set helpers, while the thread-static
' order flag and nesting depth describe the geometry currently being read.
Imports sellaTia.TypeLib

Module unEdWKBGeometry

    ''' <summary>
    ''' WKB type codes. The Z, M and ZM variants add 1000, 2000 and 3000 to the 2D code, so Polygon
    ''' 3 becomes PolygonZ 1003. The reader casts the raw integer to this enum without checking it,
    ''' so a code not listed here matches no Case and produces Nothing.
    ''' </summary>
    Private Enum WKBGeometryType
        wkbPoint = 1
        wkbLineString = 2
        wkbPolygon = 3
        wkbTriangle = 17
        wkbMultiPoint = 4
        wkbMultiLineString = 5
        wkbMultiPolygon = 6
        wkbGeometryCollection = 7
        wkbPolyhedralSurface = 15
        wkbTIN = 16
        wkbPointZ = 1001
        wkbLineStringZ = 1002
        wkbPolygonZ = 1003
        wkbTriangleZ = 1017
        wkbMultiPointZ = 1004
        wkbMultiLineStringZ = 1005
        wkbMultiPolygonZ = 1006
        wkbGeometryCollectionZ = 1007
        wkbPolyhedralSurfaceZ = 1015
        wkbTINZ = 1016
        wkbPointM = 2001
        wkbLineStringM = 2002
        wkbPolygonM = 2003
        wkbTriangleM = 2017
        wkbMultiPointM = 2004
        wkbMultiLineStringM = 2005
        wkbMultiPolygonM = 2006
        wkbGeometryCollectionM = 2007
        wkbPolyhedralSurfaceM = 2015
        wkbTINM = 2016
        wkbPointZM = 3001
        wkbLineStringZM = 3002
        wkbPolygonZM = 3003
        wkbTriangleZM = 3017
        wkbMultiPointZM = 3004
        wkbMultiLineStringZM = 3005
        wkbMultiPolygonZM = 3006
        wkbGeometryCollectionZM = 3007
        wkbPolyhedralSurfaceZM = 3015
        wkbTinZM = 3016
    End Enum

    ' Set from the order marker of the geometry being read. True when its values are big-endian.
    <System.ThreadStatic> Private wkb_big_endian As Boolean

    ' Nesting level of GetGraphicObjectFromWKBByteArray, so only the outermost call reads the
    ' optional object-type byte.
    <System.ThreadStatic> Private wkb_read_depth As Integer

    ''' <summary>
    ''' The WKB of the graphic object, its type in the spare last byte so that a rectangle or an
    ''' ellipse reads back as such. Unsupported types give an empty array.
    ''' </summary>
    Public Function GetWKBByteArrayFromGraphicObject(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        ' Starts as an empty array and stays empty for any object type that falls outside the
        ' three ranges below.
        Dim byte_array() As Byte = New Byte() {}
        Try
            ' Each range tests the numeric values of enumGraphicObjectType from the first member
            ' to the second, so these cases depend on the order of that enum's members.
            Select Case graphic_object.Type
                Case TypeLib.enumGraphicObjectType.POINT To TypeLib.enumGraphicObjectType.enumText
                    byte_array = GetByteArrayFromPoint(graphic_object)
                Case TypeLib.enumGraphicObjectType.UsekObjekt To TypeLib.enumGraphicObjectType.GRIP
                    byte_array = GetByteArrayFromEdge(graphic_object)
                Case TypeLib.enumGraphicObjectType.enumPolygon To TypeLib.enumGraphicObjectType.ELLIPSE
                    byte_array = GetByteArrayFromRegion(graphic_object)
            End Select
            ' Each writer sizes its array with ReDim to an upper bound equal to the byte count it
            ' writes, which leaves one unused element at the end. The type goes into that element.
            ' On reading, a value of 0 means the caller's type is kept. A type above 255 makes
            ' CByte throw, and then the array is returned with that byte still 0.
            If byte_array.Length > 0 Then byte_array(byte_array.Length - 1) = CByte(graphic_object.Type)
        Catch ex As Exception
            GlobalWriteError("unEdWKBGeometry:GetWKBByteArrayFromGraphicObject", ex, "", "unEd")
        End Try
        Return byte_array
    End Function

    ''' <summary>
    ''' A single vertex is written as one PointZ. Any other vertex count, zero included, is written
    ''' as a MultiPointZ whose members are complete PointZ geometries with their own marker and
    ''' type.
    ''' </summary>
    Private Function GetByteArrayFromPoint(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try

            Dim position As Integer = 0
            ' 5 bytes cover the order marker (1 byte) and the type code (4 bytes).
            Dim length As Integer = 5

            If graphic_object.Vertexes.Count = 1 Then
                ' X, Y and Z are 8-byte doubles, so length becomes 29. ReDim to 29 gives 30
                ' elements, and the 30th is the spare type byte.
                length += 4 * 6

                ReDim GetByteArrayFromPoint(length)

                ' Marker 1 declares the values that follow to be little-endian. The integer and
                ' double helpers copy the value's bytes from memory as they are.
                SetByteToByteArray(1, position, GetByteArrayFromPoint)
                SetIntegerToByteArray(1001, position, GetByteArrayFromPoint)

                SetPointToByteArray(graphic_object.Vertexes(0), position, GetByteArrayFromPoint, WKBGeometryType.wkbPointZ)
            Else
                ' Adds the 4-byte member count, then 29 bytes per member (5-byte header and 24
                ' bytes of coordinates). For example, two vertexes give 5 + 4 + 58 = 67, and the
                ' array holds 68 bytes.
                length += 4 + graphic_object.Vertexes.Count * 29

                ReDim GetByteArrayFromPoint(length)

                SetByteToByteArray(1, position, GetByteArrayFromPoint)
                SetIntegerToByteArray(1004, position, GetByteArrayFromPoint)
                SetIntegerToByteArray(graphic_object.Vertexes.Count, position, GetByteArrayFromPoint)

                For i As Integer = 0 To graphic_object.Vertexes.Count - 1
                    SetByteToByteArray(1, position, GetByteArrayFromPoint)
                    SetIntegerToByteArray(1001, position, GetByteArrayFromPoint)
                    SetPointToByteArray(graphic_object.Vertexes(i), position, GetByteArrayFromPoint, WKBGeometryType.wkbPointZ)
                Next
            End If

        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetByteArrayFromPoint", exception, "", "unEd")
            ' An upper bound of -1 gives an empty array, so the caller skips setting the type
            ' byte.
            ReDim GetByteArrayFromPoint(-1)
        End Try
    End Function

    ''' <summary>
    ''' Without parts the vertexes are written as a single LineStringZ. With parts the result is a
    ''' MultiLineStringZ whose first member is the object's own vertexes and whose other members are
    ''' its parts in order.
    ''' </summary>
    Private Function GetByteArrayFromEdge(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            Dim position As Integer = 0
            Dim length As Integer = 5

            If graphic_object.NumberOfParts = 0 Then
                ' The 4-byte vertex count plus 24 bytes per XYZ vertex.
                length += 4 + graphic_object.Vertexes.Count * 24
                ReDim GetByteArrayFromEdge(length)

                SetByteToByteArray(1, position, GetByteArrayFromEdge)
                SetIntegerToByteArray(1002, position, GetByteArrayFromEdge)

                SetLinearRingToByteArray(graphic_object.Vertexes, position, GetByteArrayFromEdge, WKBGeometryType.wkbLineStringZ)
            Else
                ' Member count of the MultiLineString.
                length += 4

                ' Header and contents of the first member, which holds the object's own vertexes.
                ' Each part adds the same two amounts in the loop below.
                length += 5
                length += 4 + graphic_object.Vertexes.Count * 24

                For i As Integer = 0 To graphic_object.NumberOfParts - 1
                    length += 5
                    length += 4 + graphic_object.Part(i).Vertexes.Count * 24
                Next

                ReDim GetByteArrayFromEdge(length)

                SetByteToByteArray(1, position, GetByteArrayFromEdge)
                SetIntegerToByteArray(1005, position, GetByteArrayFromEdge)
                ' The member count includes the object's own vertex list, so it is one more than
                ' NumberOfParts.
                SetIntegerToByteArray(graphic_object.NumberOfParts + 1, position, GetByteArrayFromEdge)

                SetByteToByteArray(1, position, GetByteArrayFromEdge)
                SetIntegerToByteArray(1002, position, GetByteArrayFromEdge)
                SetLinearRingToByteArray(graphic_object.Vertexes, position, GetByteArrayFromEdge, WKBGeometryType.wkbLineStringZ)

                For r As Integer = 0 To graphic_object.NumberOfParts - 1
                    SetByteToByteArray(1, position, GetByteArrayFromEdge)
                    SetIntegerToByteArray(1002, position, GetByteArrayFromEdge)
                    SetLinearRingToByteArray(graphic_object.Part(r).Vertexes, position, GetByteArrayFromEdge, WKBGeometryType.wkbLineStringZ)
                Next

            End If

        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetByteArrayFromEdge", exception, "", "unEd")
            ReDim GetByteArrayFromEdge(-1)
        End Try
    End Function

    ''' <summary>
    ''' Writes one PolygonZ. The object's own vertexes form the first (outer) ring, and each part
    ''' adds one ring after it.
    ''' </summary>
    Private Function GetByteArrayFromRegion(ByVal graphic_object As TypeLib.IGraphicObject) As Byte()
        Try
            Dim position As Integer = 0
            ' 9 bytes cover the marker, the type code and the ring count. Unlike multi-geometry
            ' members, the rings carry no header of their own.
            Dim length As Integer = 9

            length += 4 + graphic_object.Vertexes.Count * 24
            If graphic_object.NumberOfParts > 0 Then
                For i As Integer = 0 To graphic_object.NumberOfParts - 1
                    length += 4 + graphic_object.Part(i).Vertexes.Count * 24
                Next
            End If

            ReDim GetByteArrayFromRegion(length)

            SetByteToByteArray(1, position, GetByteArrayFromRegion)
            SetIntegerToByteArray(1003, position, GetByteArrayFromRegion)
            ' The ring count is NumberOfParts + 1, for example 3 rings for an object with two
            ' parts.
            SetIntegerToByteArray(graphic_object.NumberOfParts + 1, position, GetByteArrayFromRegion)

            ' Each ring is only a vertex count followed by its points, so each ring adds 4 + 24 ×
            ' vertexes to the length computed above.
            SetLinearRingToByteArray(graphic_object.Vertexes, position, GetByteArrayFromRegion, WKBGeometryType.wkbPolygonZ)

            If graphic_object.NumberOfParts > 0 Then
                For i As Integer = 0 To graphic_object.NumberOfParts - 1
                    SetLinearRingToByteArray(graphic_object.Part(i).Vertexes, position, GetByteArrayFromRegion, WKBGeometryType.wkbPolygonZ)
                Next
            End If
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetByteArrayFromRegion", exception, "", "unEd")
            ReDim GetByteArrayFromRegion(-1)
        End Try
    End Function

    ''' <summary>
    ''' Reads one geometry starting at position and returns it as a clsGraphicObject, or Nothing
    ''' when the array is too short, the type code is unknown or any step throws. Position is ByRef,
    ''' so after the call it points just past the data consumed. This lets nested calls and callers
    ''' reading several geometries from one array continue from there.
    ''' </summary>
    Public Function GetGraphicObjectFromWKBByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As clsGraphicObject
        Try
            ' The Finally block undoes this increment on every exit path, so the depth is 1 again
            ' only for the outermost call.
            wkb_read_depth += 1
            Dim graphic_object As TypeLib.IGraphicObject = Nothing
            ' Arrays of 3 bytes or fewer are not read, and the function returns Nothing.
            If byte_array.Length > 3 Then
                ' A marker of 0 means the integers and doubles of this geometry are big-endian.
                Dim byte_endian As Byte = GetByteFromByteArray(position, byte_array)
                wkb_big_endian = (byte_endian = 0)
                ' Each geometry, nested members included, sets the order flag again from its own
                ' marker. The member count below is read with the parent's order before any member
                ' changes the flag.
                Dim geometry_type As Integer = GetIntegerFromByteArray(position, byte_array)
                Dim wkb_geometry_type As WKBGeometryType = CType(geometry_type, WKBGeometryType)
                Select Case wkb_geometry_type
                    Case WKBGeometryType.wkbPoint, WKBGeometryType.wkbPointM, WKBGeometryType.wkbPointZ, WKBGeometryType.wkbPointZM
                        graphic_object = GetPointGraphicObjectFromByteArray(position, byte_array, wkb_geometry_type, GraphicObjectType)
                    Case WKBGeometryType.wkbLineString, WKBGeometryType.wkbLineStringM, WKBGeometryType.wkbLineStringZ, WKBGeometryType.wkbLineStringZM
                        graphic_object = GetEdgeGraphicObjectFromByteArray(position, byte_array, wkb_geometry_type, GraphicObjectType)
                    Case WKBGeometryType.wkbPolygon, WKBGeometryType.wkbPolygonM, WKBGeometryType.wkbPolygonZ, WKBGeometryType.wkbPolygonZM, WKBGeometryType.wkbTriangle, WKBGeometryType.wkbTriangleM, WKBGeometryType.wkbTriangleZ, WKBGeometryType.wkbTriangleZM
                        graphic_object = GetRegionGraphicObjectFromByteArray(position, byte_array, wkb_geometry_type, GraphicObjectType)
                    Case WKBGeometryType.wkbMultiPoint, WKBGeometryType.wkbMultiPointM, WKBGeometryType.wkbMultiPointZ, WKBGeometryType.wkbMultiPointZM
                        Dim count As Integer = GetIntegerFromByteArray(position, byte_array)
                        ' Every member point takes at least a 5-byte header, so a count larger
                        ' than the remaining bytes divided by 5 throws, and the outer Catch
                        ' returns Nothing.
                        CheckCountAgainstRemainingBytes(count, 5, position, byte_array)
                        If count > 0 Then
                            count -= 1
                            ' The first member becomes the result object, and later members are
                            ' read only to take their vertex.
                            For i As Integer = 0 To count
                                If i = 0 Then
                                    graphic_object = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                Else
                                    Dim graphic_object_point As clsGraphicObject = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                    ' Only the first vertex of each later member is kept and
                                    ' appended. A member that came back Nothing throws here, and
                                    ' the whole read returns Nothing.
                                    graphic_object.VertexAdd(graphic_object_point.Vertex(0))
                                End If
                            Next
                            ' The null-conditional call covers a first member that came back
                            ' Nothing when there are no later members to fail on.
                            graphic_object?.ExtendsRefresh()
                        End If
                    Case WKBGeometryType.wkbMultiLineString, WKBGeometryType.wkbMultiLineStringM, WKBGeometryType.wkbMultiLineStringZ, WKBGeometryType.wkbMultiLineStringZM,
                        WKBGeometryType.wkbMultiPolygon, WKBGeometryType.wkbMultiPolygonM, WKBGeometryType.wkbMultiPolygonZ, WKBGeometryType.wkbMultiPolygonZM,
                        WKBGeometryType.wkbPolyhedralSurface, WKBGeometryType.wkbPolyhedralSurfaceM, WKBGeometryType.wkbPolyhedralSurfaceZ, WKBGeometryType.wkbPolyhedralSurfaceZM,
                        WKBGeometryType.wkbTIN, WKBGeometryType.wkbTINM, WKBGeometryType.wkbTINZ, WKBGeometryType.wkbTinZM
                        ' Multi-lines, multi-polygons, polyhedral surfaces and TINs are handled
                        ' the same way: the first member is the result object and every later
                        ' member is added to it as a part.
                        Dim count As Integer = GetIntegerFromByteArray(position, byte_array)
                        CheckCountAgainstRemainingBytes(count, 5, position, byte_array)
                        If count > 0 Then
                            count -= 1
                            For i As Integer = 0 To count
                                If i = 0 Then
                                    graphic_object = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                Else
                                    Dim graphic_object_part As clsGraphicObject = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                    graphic_object.PartAdd(graphic_object_part)
                                End If
                            Next
                            graphic_object?.ExtendsRefresh()
                        End If
                    Case WKBGeometryType.wkbGeometryCollection, WKBGeometryType.wkbGeometryCollectionM, WKBGeometryType.wkbGeometryCollectionZ, WKBGeometryType.wkbGeometryCollectionZM
                        ' Collections are folded into parts exactly like the multi-geometries
                        ' above, whatever their member types are.
                        Dim count As Integer = GetIntegerFromByteArray(position, byte_array)
                        CheckCountAgainstRemainingBytes(count, 5, position, byte_array)
                        If count > 0 Then
                            count -= 1
                            For i As Integer = 0 To count
                                If i = 0 Then
                                    graphic_object = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                Else
                                    Dim graphic_object_part As clsGraphicObject = GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
                                    graphic_object.PartAdd(graphic_object_part)
                                End If
                            Next
                            graphic_object?.ExtendsRefresh()
                        End If
                End Select

                ' The optional object-type byte is read only by the outermost call, when exactly
                ' one byte is left after the geometry. A value of 0 keeps the type the caller
                ' passed in. Any other value is cast to enumGraphicObjectType.
                If wkb_read_depth = 1 AndAlso byte_array.Length = position + 1 Then
                    ' For example, a single point written by GetWKBByteArrayFromGraphicObject is
                    ' 30 bytes long. After reading 29 of them position is 29, which equals the
                    ' length minus one, so the last byte is read as the type.
                    Dim type As Byte = GetByteFromByteArray(position, byte_array)
                    If type <> 0 Then
                        ' If no geometry was produced, this call throws on Nothing, and the Catch
                        ' below logs the error and returns Nothing.
                        DirectCast(graphic_object, clsGraphicObject).ChangeGraphicObjectType(CType(type, TypeLib.enumGraphicObjectType))
                    End If
                End If

            End If

            Return DirectCast(graphic_object, clsGraphicObject)
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetGraphicObjectFromWKBByteArray", exception, "", "unEd")
            ' Covers errors passed on by the edge and region readers as well as null or cast
            ' failures in this method.
            Return Nothing
        Finally
            wkb_read_depth -= 1
        End Try
    End Function

    ''' <summary>
    ''' Builds an object of the caller's type holding the single vertex read at position. Read
    ''' errors are only logged, so the object is returned even if a coordinate could not be read.
    ''' </summary>
    Private Function GetPointGraphicObjectFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal wkb_geometry_type As WKBGeometryType, ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As clsGraphicObject
        Dim graphic_object As IGraphicObject = New clsGraphicObject(GraphicObjectType)
        Try
            Dim vertex As unEdPoint = GetPointFromByteArray(position, byte_array, wkb_geometry_type)
            ' The constructor may already create vertexes. In that case the first one is replaced
            ' with a copy of the read point instead of a second one being added.
            If graphic_object.Vertexes.Count > 0 Then
                graphic_object.Vertex(0) = New unEdPoint(vertex)
            Else
                graphic_object.VertexAdd(vertex)
            End If
            graphic_object.ExtendsRefresh()
        Catch exc As Exception
            GlobalWriteError("unEdWKBGeometry:GetPointGraphicObjectFromByteArray", exc, "", "unEd")
        End Try
        Return DirectCast(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' The whole LineString becomes the object's vertex list. Errors are logged and passed on, and
    ''' the caller turns them into a Nothing result.
    ''' </summary>
    Private Function GetEdgeGraphicObjectFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal wkb_geometry_type As WKBGeometryType, ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As clsGraphicObject
        Dim graphic_object As IGraphicObject = New clsGraphicObject(GraphicObjectType)
        Try

            graphic_object.Vertexes = GetLinearRingFromByteArray(position, byte_array, wkb_geometry_type)
            graphic_object.ExtendsRefresh()

        Catch exc As Exception
            GlobalWriteError("unEdWKBGeometry:GetEdgeGraphicObjectFromByteArray", exc, "", "unEd")
            Throw
        End Try
        Return DirectCast(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' Reads a polygon or triangle. The first ring becomes the object's own vertexes, and each
    ''' further ring becomes a part.
    ''' </summary>
    Private Function GetRegionGraphicObjectFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal wkb_geometry_type As WKBGeometryType, ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As clsGraphicObject
        Dim graphic_object As IGraphicObject = New clsGraphicObject(GraphicObjectType)
        Try
            Dim count As Integer = GetIntegerFromByteArray(position, byte_array)
            ' Each ring needs at least its 4-byte vertex count. A larger ring count throws, and
            ' the error is logged and passed on to the caller.
            CheckCountAgainstRemainingBytes(count, 4, position, byte_array)
            ' A ring count of zero or less leaves the object empty and returns it without
            ' throwing.
            If count > 0 Then
                graphic_object.Vertexes = GetLinearRingFromByteArray(position, byte_array, wkb_geometry_type)
                count -= 1
                ' For example, a count of 3 becomes 2 after the outer ring, then 1 as the last
                ' loop index, so two inner rings are read.
                If count > 0 Then
                    count -= 1
                    For i As Integer = 0 To count
                        ' Inner rings become enumPolygon parts whatever type the caller asked for.
                        Dim part_graphic_object As IGraphicObject = New clsGraphicObject(enumGraphicObjectType.enumPolygon)
                        part_graphic_object.Vertexes = GetLinearRingFromByteArray(position, byte_array, wkb_geometry_type)
                        part_graphic_object.ExtendsRefresh()
                        graphic_object.PartAdd(part_graphic_object)
                    Next
                End If
                graphic_object.ExtendsRefresh()

                ' Only the outer object is checked, so inner rings stay enumPolygon regardless of their
                ' vertex count.
                If graphic_object.NumberOfVertexes = 2 AndAlso graphic_object.Type = enumGraphicObjectType.enumPolygon Then
                    DirectCast(graphic_object, clsGraphicObject).ChangeGraphicObjectType(enumGraphicObjectType.GRIP)
                End If
            End If
        Catch exc As Exception
            GlobalWriteError("unEdWKBGeometry:GetRegionGraphicObjectFromByteArray", exc, "", "unEd")
            Throw
        End Try
        Return DirectCast(graphic_object, clsGraphicObject)
    End Function

    ''' <summary>
    ''' Writes X and Y, then Z for every type except the 2D wkbPoint. ZM types also get an M value
    ''' of 0 as a fourth double, so a point takes 16, 24 or 32 bytes.
    ''' </summary>
    Private Sub SetPointToByteArray(ByVal vertex As unEdPoint, ByRef position As Integer, ByRef byte_array() As Byte, ByVal wkb_geometry_point_type As WKBGeometryType)
        Try
            SetDoubleToByteArray(vertex.X, position, byte_array)
            SetDoubleToByteArray(vertex.Y, position, byte_array)
            If wkb_geometry_point_type <> WKBGeometryType.wkbPoint Then
                SetDoubleToByteArray(vertex.Z, position, byte_array)
                If wkb_geometry_point_type = WKBGeometryType.wkbPointZM Then
                    SetDoubleToByteArray(0, position, byte_array)
                End If
            End If
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:SetPointToByteArray", exception, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Maps the line, polygon or triangle type to the point layout of its vertexes, then writes the
    ''' 4-byte vertex count followed by each vertex. The writers above always pass a Z type, which
    ''' gives the 24 bytes per vertex their length calculations assume.
    ''' </summary>
    Private Sub SetLinearRingToByteArray(ByVal vertexes As List(Of unEdPoint), ByRef position As Integer, ByRef byte_array() As Byte, ByVal wkb_geometry_type As WKBGeometryType)
        Try
            ' Types not listed below keep the 2D layout.
            Dim wkb_geometry_point_type As WKBGeometryType = WKBGeometryType.wkbPoint
            Select Case wkb_geometry_type
                Case WKBGeometryType.wkbLineString, WKBGeometryType.wkbPolygon, WKBGeometryType.wkbTriangle
                    wkb_geometry_point_type = WKBGeometryType.wkbPoint
                Case WKBGeometryType.wkbLineStringZ, WKBGeometryType.wkbPolygonZ, WKBGeometryType.wkbTriangleZ
                    wkb_geometry_point_type = WKBGeometryType.wkbPointZ
                Case WKBGeometryType.wkbLineStringM, WKBGeometryType.wkbPolygonM, WKBGeometryType.wkbTriangleM
                    wkb_geometry_point_type = WKBGeometryType.wkbPointM
                Case WKBGeometryType.wkbLineStringZM, WKBGeometryType.wkbPolygonZM, WKBGeometryType.wkbTriangleZM
                    wkb_geometry_point_type = WKBGeometryType.wkbPointZM
            End Select

            Dim l As Integer = vertexes.Count
            SetIntegerToByteArray(l, position, byte_array)

            For i As Integer = 0 To l - 1
                SetPointToByteArray(vertexes(i), position, byte_array, wkb_geometry_point_type)
            Next
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:SetLinearRingToByteArray", exception, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Reads X and Y, and then a third double into Z for every type except wkbPoint. For ZM the
    ''' fourth double is read only to move past it and is discarded. On a read error the fields not
    ''' yet read keep their default values.
    ''' </summary>
    Private Function GetPointFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal wkb_geometry_point_type As WKBGeometryType) As unEdPoint
        Dim vertex As New unEdPoint
        Try
            vertex.X = GetDoubleFromByteArray(position, byte_array)
            vertex.Y = GetDoubleFromByteArray(position, byte_array)
            If wkb_geometry_point_type <> WKBGeometryType.wkbPoint Then
                vertex.Z = GetDoubleFromByteArray(position, byte_array)
                If wkb_geometry_point_type = WKBGeometryType.wkbPointZM Then
                    GetDoubleFromByteArray(position, byte_array)
                End If
            End If
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetPointFromByteArray", exception, "", "unEd")
        End Try
        Return vertex
    End Function

    ''' <summary>
    ''' Reads one vertex list: a 4-byte count followed by that many points, with the layout taken
    ''' from the geometry type. Errors are passed on to the caller.
    ''' </summary>
    Private Function GetLinearRingFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte, ByVal wkb_geometry_type As WKBGeometryType) As List(Of unEdPoint)
        Dim vertexes As New List(Of unEdPoint)
        Try
            Dim wkb_geometry_point_type As WKBGeometryType = WKBGeometryType.wkbPoint
            Select Case wkb_geometry_type
                Case WKBGeometryType.wkbLineString, WKBGeometryType.wkbPolygon, WKBGeometryType.wkbTriangle
                    wkb_geometry_point_type = WKBGeometryType.wkbPoint
                Case WKBGeometryType.wkbLineStringZ, WKBGeometryType.wkbPolygonZ, WKBGeometryType.wkbTriangleZ
                    wkb_geometry_point_type = WKBGeometryType.wkbPointZ
                Case WKBGeometryType.wkbLineStringM, WKBGeometryType.wkbPolygonM, WKBGeometryType.wkbTriangleM
                    wkb_geometry_point_type = WKBGeometryType.wkbPointM
                Case WKBGeometryType.wkbLineStringZM, WKBGeometryType.wkbPolygonZM, WKBGeometryType.wkbTriangleZM
                    wkb_geometry_point_type = WKBGeometryType.wkbPointZM
            End Select

            ' The point size in bytes is 16 for XY, 32 for XYZM, and 24 for both XYZ and XYM,
            ' matching how many doubles GetPointFromByteArray reads.
            Dim point_size As Integer = If(wkb_geometry_point_type = WKBGeometryType.wkbPoint, 16, If(wkb_geometry_point_type = WKBGeometryType.wkbPointZM, 32, 24))
            Dim count As Integer = GetIntegerFromByteArray(position, byte_array)
            CheckCountAgainstRemainingBytes(count, point_size, position, byte_array)
            ' A count of zero or less gives a loop bound of -1 or lower, so the list comes back
            ' empty.
            Dim l As Integer = count - 1
            For i As Integer = 0 To l
                Dim vertex As unEdPoint = GetPointFromByteArray(position, byte_array, wkb_geometry_point_type)
                vertexes.Add(vertex)
            Next
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetLinearRingFromByteArray", exception, "", "unEd")
            Throw
        End Try
        Return vertexes
    End Function

    ''' <summary>
    ''' Throws when a positive count cannot fit in the bytes left after position. For example, with
    ''' 100 bytes left and 24-byte points the maximum is 100 \ 24 = 4, so a count of 5 throws. A
    ''' count of zero or less always passes.
    ''' </summary>
    Private Sub CheckCountAgainstRemainingBytes(ByVal count As Integer, ByVal element_size As Integer, ByVal position As Integer, ByVal byte_array() As Byte)
        If count > 0 AndAlso count > (byte_array.Length - position) \ element_size Then
            Throw New System.IO.InvalidDataException("Element count exceeds the remaining data.")
        End If
    End Sub

    ''' <summary>
    ''' Copies size bytes from position into unmanaged memory at p, reversing them when the current
    ''' geometry is big-endian and the machine is little-endian. For example, the big-endian integer
    ''' 1, stored as 00 00 00 01, becomes 01 00 00 00 and reads as 1.
    ''' </summary>
    Private Sub CopyValueBytes(ByVal byte_array() As Byte, ByVal position As Integer, ByVal p As IntPtr, ByVal size As Integer)
        If wkb_big_endian AndAlso System.BitConverter.IsLittleEndian Then
            Dim value_bytes(size - 1) As Byte
            Array.Copy(byte_array, position, value_bytes, 0, size)
            Array.Reverse(value_bytes)
            System.Runtime.InteropServices.Marshal.Copy(value_bytes, 0, p, size)
        Else
            System.Runtime.InteropServices.Marshal.Copy(byte_array, position, p, size)
        End If
    End Sub

    ''' <summary>
    ''' An index past the end is logged and position stays unchanged, so a failed write does not
    ''' move later writes forward.
    ''' </summary>
    Private Sub SetByteToByteArray(ByVal value As Byte, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            byte_array(position) = value
            position += 1
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:SetByteToByteArray", exception, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the integer's 4 bytes in the machine's byte order through an unmanaged buffer. The
    ''' Finally block frees the buffer on every path, including the Exit Sub. If the copy fails,
    ''' position is not advanced.
    ''' </summary>
    Private Sub SetIntegerToByteArray(ByVal value As Integer, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim p As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, p, False)
            System.Runtime.InteropServices.Marshal.Copy(p, byte_array, position, 4)
            position += 4
            Exit Sub
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:SetIntegerToByteArray", exception, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(p)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as SetIntegerToByteArray for an 8-byte double.
    ''' </summary>
    Private Sub SetDoubleToByteArray(ByVal value As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim p As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, p, False)
            System.Runtime.InteropServices.Marshal.Copy(p, byte_array, position, 8)
            position += 8
            Exit Sub
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:SetDoubleToByteArray", exception, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(p)
        End Try
    End Sub

    Private Function GetByteFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Byte
        ' Returns 0 without moving position when the index is past the end, which also reads as
        ' "keep the caller's type" for the trailing type byte.
        GetByteFromByteArray = 0
        Try
            GetByteFromByteArray = byte_array(position)
            position += 1
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetByteFromByteArray", exception, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when fewer than 4 bytes remain. CopyValueBytes throws before position is advanced,
    ''' so position stays put.
    ''' </summary>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Integer
        Dim p As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
        GetIntegerFromByteArray = 0
        Try
            CopyValueBytes(byte_array, position, p, 4)
            position += 4
            GetIntegerFromByteArray = CInt(System.Runtime.InteropServices.Marshal.PtrToStructure(p, GetType(Integer)))
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetIntegerFromByteArray", exception, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(p)
        End Try
    End Function

    ''' <summary>
    ''' Reads 8 bytes with the current byte order. On failure it returns 0 and leaves position
    ''' unchanged.
    ''' </summary>
    Private Function GetDoubleFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Double
        Dim p As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)
        GetDoubleFromByteArray = 0
        Try
            CopyValueBytes(byte_array, position, p, 8)
            position += 8
            GetDoubleFromByteArray = CDbl(System.Runtime.InteropServices.Marshal.PtrToStructure(p, GetType(Double)))
        Catch exception As Exception
            GlobalWriteError("unEdWKBGeometry:GetDoubleFromByteArray", exception, "", "unEd")
        Finally
            System.Runtime.InteropServices.Marshal.FreeHGlobal(p)
        End Try
    End Function

End Module
