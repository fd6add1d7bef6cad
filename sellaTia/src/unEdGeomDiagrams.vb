''' <summary>
''' Builds a convex hull, Delaunay triangles and one Voronoi cell per point from lists of
''' TypeLib.unEdPoint by converting them to OGR geometries, running the OGR operation and reading
''' the vertices back out. Each public function returns an empty list unless bGDALUsable is True.
''' Polygons are read back as their exterior ring, which OGR stores closed, so a triangle comes back
''' as four points with the last repeating the first. GDAL_VoronoiTessellation uses the other steps
''' in turn: it triangulates the points, computes a center point for each triangle, gathers the
''' centers around each input point, adds outer points where the point's edges lie on the hull, and
''' clips the hull of that set to a buffer around the input hull.
''' </summary>
Module unEdGeomDiagrams


    ''' <summary>
    ''' The list is filled only when OGR's hull is a point, line string, polygon or ring; a hull of
    ''' collinear input is a line string and comes back as its points, while a collection type
    ''' leaves the list empty.
    ''' </summary>
    Public Function GDAL_MakeConvexHull( _
    ByVal points As List(Of TypeLib.unEdPoint) _
    ) As List(Of TypeLib.unEdPoint)

        Dim res = New List(Of TypeLib.unEdPoint)

        If bGDALUsable = True Then
            Dim hull As OSGeo.OGR.Geometry = GetGDALMultipointGeometryFromPoints(points).ConvexHull

            If Not (hull Is Nothing) Then
                If IsSimpleGeometry(hull.GetGeometryType) Then
                    res = GetListOfVertexesFromGDALGeometry(hull)
                End If
            End If
        End If

        Return res

    End Function

    ''' <summary>
    ''' Returns one closed vertex list per triangle in OGR's order; indices 0 to 2 are the corners
    ''' and index 3 repeats index 0.
    ''' </summary>
    Public Function GDAL_DelaunayTriangulation( _
    ByVal points As List(Of TypeLib.unEdPoint) _
    ) As List(Of List(Of TypeLib.unEdPoint))

        Dim res = New List(Of List(Of TypeLib.unEdPoint))

        If bGDALUsable = True Then

            Dim mp As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbMultiPoint)
            Dim tris As OSGeo.OGR.Geometry

            For j As Integer = 0 To points.Count - 1
                Dim pt As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbPoint)
                pt.AddPoint(points(j).X, points(j).Y, points(j).Z)
                mp.AddGeometry(pt)
            Next

            ' 0.01 is the snapping tolerance in input units, and 0 requests triangles as polygons
            ' rather than edges only; a Nothing result leaves res empty.
            tris = mp.DelaunayTriangulation(0.01, 0)

            If (Not tris Is Nothing) Then
                Dim tri As OSGeo.OGR.Geometry = Nothing

                For j As Integer = 0 To tris.GetGeometryCount - 1
                    tri = tris.GetGeometryRef(j)
                    ' Members that are not simple geometries are skipped, so res can hold fewer
                    ' entries than tris has geometries.
                    If IsSimpleGeometry(tri.GetGeometryType) Then
                        Dim vl As List(Of TypeLib.unEdPoint) = GetListOfVertexesFromGDALGeometry(tri)
                        res.Add(vl)
                    End If
                Next

            End If
        End If

        Return res

    End Function

    ''' <summary>
    ''' Returns exactly one cell per input point, with res(j) belonging to points(j), because each
    ''' pass of the outer loop adds one list.
    ''' </summary>
    Public Function GDAL_VoronoiTessellation(points As List(Of TypeLib.unEdPoint)) As List(Of List(Of TypeLib.unEdPoint))

        Dim res = New List(Of List(Of TypeLib.unEdPoint))

        If bGDALUsable = True Then

            Dim hull = GetGDALMultipointGeometryFromPoints(points).ConvexHull

            Dim hullVertexes = GetListOfVertexesFromGDALGeometry(hull)

            ' For a hull ring (0,0),(10,0),(10,10),(0,10),(0,0), the distances from the first
            ' vertex are 10, 14.14, 10 and 0, so the average is 8.54 and a quarter of it is about
            ' 2.13.
            Dim avDist As Double = GetAverageDistanceBetweenPoints(hullVertexes)
            avDist /= 4

            ' Grows the hull outward by avDist, using 5 segments per quarter circle at the rounded
            ' corners; every cell is later clipped to this shape.
            Dim hullBuffer As OSGeo.OGR.Geometry = hull.Buffer(avDist, 5)

            Dim triangles As List(Of List(Of TypeLib.unEdPoint)) = GDAL_DelaunayTriangulation(points)
            ' triangleCenterPoints(i) belongs to triangles(i), so both lists are indexed with the
            ' same triIdxs entry.
            Dim triangleCenterPoints As List(Of TypeLib.unEdPoint) = GetCenterPointsOfTriangles(triangles)

            Dim triIdxs As List(Of Integer)
            Dim ptIdx1 As Integer = 0
            Dim ptIdx2 As Integer = 0
            Dim ptIdx3 As Integer = 0
            Dim distPtToSideOfTri As Double = 0
            Dim ptDistOnSideOfTri = New TypeLib.unEdPoint
            Dim ptExtend As TypeLib.unEdPoint = Nothing
            Dim listVoronoiTriangleVertexes As List(Of TypeLib.unEdPoint) = New List(Of TypeLib.unEdPoint)

            For j As Integer = 0 To points.Count - 1

                triIdxs = GetIndexesOfTrianglesWithVertexInPoint(points(j), triangles)

                ' The same list is reused for every point, so clearing it keeps the previous
                ' cell's vertices out.
                listVoronoiTriangleVertexes.Clear()

                For k As Integer = 0 To triIdxs.Count - 1

                    ptIdx1 = GetIndexOfVertexInTriangle(triangles(triIdxs(k)), points(j))

                    If ptIdx1 > -1 Then

                        listVoronoiTriangleVertexes.Add(triangleCenterPoints(triIdxs(k)))

                        ' Picks the other two corners: 0 gives 2 and 1, 1 gives 0 and 2, and 2
                        ' gives 1 and 0. Together with ptIdx1, these name the two triangle edges
                        ' that meet at the point.
                        If ptIdx1 = 0 Then
                            ptIdx2 = 2
                            ptIdx3 = 1
                        ElseIf ptIdx1 = 1 Then
                            ptIdx2 = 0
                            ptIdx3 = 2
                        ElseIf ptIdx1 = 2 Then
                            ptIdx2 = 1
                            ptIdx3 = 0
                        End If

                        ' A hull edge has no neighboring triangle across it, so the cell would be
                        ' open on that side; an extra vertex placed beyond the edge closes it.
                        ' PointToLineDistance measures the center's distance to the edge and
                        ' receives ptDistOnSideOfTri, which the next call uses as the point on the
                        ' edge.
                        If IsLineSegmentPartOfPolygonBorder(triangles(triIdxs(k))(ptIdx1), triangles(triIdxs(k))(ptIdx2), hullVertexes) Then
                            distPtToSideOfTri = PointToLineDistance(triangles(triIdxs(k))(ptIdx1), triangles(triIdxs(k))(ptIdx2), triangleCenterPoints(triIdxs(k)), ptDistOnSideOfTri)
                            ' The start and end points passed to LineTrimOrExtend are swapped
                            ' depending on whether the center lies inside the triangle; the
                            ' requested length is always the center-to-edge distance plus avDist.
                            If PointInPolygon(triangles(triIdxs(k)), triangleCenterPoints(triIdxs(k))) Then
                                ptExtend = LineTrimOrExtend(triangleCenterPoints(triIdxs(k)), ptDistOnSideOfTri, (distPtToSideOfTri + avDist))
                            Else
                                ptExtend = LineTrimOrExtend(ptDistOnSideOfTri, triangleCenterPoints(triIdxs(k)), (distPtToSideOfTri + avDist))
                            End If

                            listVoronoiTriangleVertexes.Add(ptExtend)
                        End If

                        ' Same treatment for the edge from the point to the third corner.
                        If IsLineSegmentPartOfPolygonBorder(triangles(triIdxs(k))(ptIdx1), triangles(triIdxs(k))(ptIdx3), hullVertexes) Then
                            distPtToSideOfTri = PointToLineDistance(triangles(triIdxs(k))(ptIdx1), triangles(triIdxs(k))(ptIdx3), triangleCenterPoints(triIdxs(k)), ptDistOnSideOfTri)
                            If PointInPolygon(triangles(triIdxs(k)), triangleCenterPoints(triIdxs(k))) Then
                                ptExtend = LineTrimOrExtend(triangleCenterPoints(triIdxs(k)), ptDistOnSideOfTri, (distPtToSideOfTri + avDist))
                            Else
                                ptExtend = LineTrimOrExtend(ptDistOnSideOfTri, triangleCenterPoints(triIdxs(k)), (distPtToSideOfTri + avDist))
                            End If

                            listVoronoiTriangleVertexes.Add(ptExtend)
                        End If

                    End If

                Next

                Dim vVT As List(Of TypeLib.unEdPoint) = Nothing
                ' Reassigns hull, so from here on the input hull is available only through
                ' hullVertexes and hullBuffer.
                hull = GetGDALMultipointGeometryFromPoints(listVoronoiTriangleVertexes).ConvexHull
                ' Clips the cell to the buffered hull when the two overlap; otherwise the
                ' unclipped hull is used.
                If hullBuffer.Intersect(hull) Then
                    vVT = GetListOfVertexesFromGDALGeometry(hullBuffer.Intersection(hull))
                Else
                    vVT = GetListOfVertexesFromGDALGeometry(hull)
                End If
                res.Add(vVT)

            Next j

        End If

        Return res

    End Function

    ''' <summary>
    ''' Returns True for single points, line strings, polygons and linear rings in the 2D, 25D, M
    ''' and ZM variants; multi-geometries and collections return False.
    ''' </summary>
    Private Function IsSimpleGeometry( _
    ByVal geom_type As OSGeo.OGR.wkbGeometryType _
    ) As Boolean

        Dim res As Boolean = False

        Select Case geom_type
            Case OSGeo.OGR.wkbGeometryType.wkbPoint, _
            OSGeo.OGR.wkbGeometryType.wkbPoint25D, _
            OSGeo.OGR.wkbGeometryType.wkbPointM, _
            OSGeo.OGR.wkbGeometryType.wkbPointZM
                res = True
            Case OSGeo.OGR.wkbGeometryType.wkbLineString, _
            OSGeo.OGR.wkbGeometryType.wkbLineString25D, _
            OSGeo.OGR.wkbGeometryType.wkbLineStringM, _
            OSGeo.OGR.wkbGeometryType.wkbLineStringZM
                res = True
            Case OSGeo.OGR.wkbGeometryType.wkbPolygon, _
            OSGeo.OGR.wkbGeometryType.wkbPolygon25D, _
            OSGeo.OGR.wkbGeometryType.wkbPolygonM, _
            OSGeo.OGR.wkbGeometryType.wkbPolygonZM
                res = True
            Case OSGeo.OGR.wkbGeometryType.wkbLinearRing
                res = True
        End Select

        Return res

    End Function

    ''' <summary>
    ''' Polygons are reduced to their exterior ring, GetGeometryRef(0), so any holes are dropped.
    ''' </summary>
    Private Function GetListOfVertexesFromGDALGeometry( _
    ByVal geom As OSGeo.OGR.Geometry _
    ) As List(Of TypeLib.unEdPoint)

        Dim res As List(Of TypeLib.unEdPoint) = Nothing
        ' One buffer is reused for every GetPoint call; OGR reports Z as 0 for 2D geometries, so
        ' every returned point has three coordinates.
        Dim vertex As Double() = New Double(2) {}

        Select Case geom.GetGeometryType
            Case OSGeo.OGR.wkbGeometryType.wkbPolygon, _
            OSGeo.OGR.wkbGeometryType.wkbPolygon25D, _
            OSGeo.OGR.wkbGeometryType.wkbPolygonM, _
            OSGeo.OGR.wkbGeometryType.wkbPolygonZM
                res = GetListOfVertexesFromGDALGeometry(geom.GetGeometryRef(0))
            Case Else
                res = New List(Of TypeLib.unEdPoint)
                ' OGR reports a point count only for points and curves, so any other type yields
                ' an empty list.
                For j As Integer = 0 To geom.GetPointCount - 1
                    geom.GetPoint(j, vertex)
                    res.Add(New TypeLib.unEdPoint(vertex(0), vertex(1), vertex(2)))
                Next
        End Select

        Return res

    End Function

    ''' <summary>
    ''' Each point is added with X, Y and Z, so the multipoint carries heights.
    ''' </summary>
    Private Function GetGDALMultipointGeometryFromPoints( _
    ByVal points As List(Of TypeLib.unEdPoint) _
    ) As OSGeo.OGR.Geometry

        Dim res As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbMultiPoint)

        For j As Integer = 0 To points.Count - 1
            Dim pt As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbPoint)
            pt.AddPoint(points(j).X, points(j).Y, points(j).Z)
            res.AddGeometry(pt)
        Next

        Return res

    End Function

    ''' <summary>
    ''' Appends the first vertex again only when the first and last vertices are more than 0.01
    ''' apart, so a list that is already closed is not closed twice; vertex_list needs at least one
    ''' element because index 0 is read.
    ''' </summary>
    Private Function GetGDALPolygonGeometryFromListOfVertexes( _
    ByVal vertex_list As List(Of TypeLib.unEdPoint) _
    ) As OSGeo.OGR.Geometry

        Dim res As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbPolygon)
        Dim ring As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbLinearRing)

        For j As Integer = 0 To vertex_list.Count - 1
            ring.AddPoint(vertex_list(j).X, vertex_list(j).Y, vertex_list(j).Z)
        Next

        If PointToPointDistance(vertex_list(0), vertex_list(vertex_list.Count - 1), False) > 0.01 _
Then
            ring.AddPoint(vertex_list(0).X, vertex_list(0).Y, vertex_list(0).Z)
        End If

        res.AddGeometry(ring)

        Return res

    End Function

    ''' <summary>
    ''' Computes one center per triangle from its first three vertices, skipping the closing repeat,
    ''' so res(j) matches list_of_triangles(j).
    ''' </summary>
    Private Function GetCenterPointsOfTriangles( _
    ByVal list_of_triangles As List(Of List(Of TypeLib.unEdPoint)) _
    ) As List(Of TypeLib.unEdPoint)

        Dim res = New List(Of TypeLib.unEdPoint)

        For j As Integer = 0 To list_of_triangles.Count - 1
            Dim ctpt = GetCenterPointOfTriangle( _
            list_of_triangles(j)(0), _
            list_of_triangles(j)(1), _
            list_of_triangles(j)(2), _
            1)
            res.Add(ctpt)
        Next

        Return res

    End Function

    ''' <summary>
    ''' A triangle matches when any of its corners lies within 0.1 of pt; the ElseIf chain adds each
    ''' triangle at most once, even when two corners are that close.
    ''' </summary>
    Private Function GetIndexesOfTrianglesWithVertexInPoint( _
    ByVal pt As TypeLib.unEdPoint, _
    ByVal list_of_triangles As List(Of List(Of TypeLib.unEdPoint)) _
    ) As List(Of Integer)

        Dim res = New List(Of Integer)

        For j As Integer = 0 To list_of_triangles.Count - 1
            If PointToPointDistance(pt, list_of_triangles(j)(0), False) < 0.1 _
            Then
                res.Add(j)
            ElseIf PointToPointDistance(pt, list_of_triangles(j)(1), False) < 0.1 _
            Then
                res.Add(j)
            ElseIf PointToPointDistance(pt, list_of_triangles(j)(2), False) < 0.1 _
            Then
                res.Add(j)
            End If
        Next

        Return res

    End Function

    ''' <summary>
    ''' Averages the distances from points(0) to each other point, not over all pairs. It is
    ''' declared without As, so it returns an Object that holds a Double. For a closed ring the last
    ''' point repeats points(0) and adds 0 to the sum. With a single point the division is 0/0,
    ''' which gives NaN.
    ''' </summary>
    Private Function GetAverageDistanceBetweenPoints( _
    ByVal points As List(Of TypeLib.unEdPoint) _
    )

        Dim res As Double = 0
        Dim dist As Double = 0

        For j As Integer = 1 To points.Count - 1
            dist = PointToPointDistance(points(0), points(j), False)
            res += dist
        Next

        res /= (points.Count - 1)

        Return res

    End Function

End Module
