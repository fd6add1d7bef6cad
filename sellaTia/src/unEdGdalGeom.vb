' Wraps GDAL, OGR and OSR for two jobs: reprojecting single points between two EPSG systems, and
' building hulls and tessellations from point lists. A caller runs StartUsingGdal first to set
' native library paths and register drivers. The geometry functions then do their work only while
' bGDALUsable is True. Point transforms use module state set by SetCoordinateTransformation, which
' caches one forward and one inverse transformation for the last EPSG pair. The geometry path
' turns unEdPoint lists into OGR multipoints, lets GDAL compute convex hulls and Delaunay
' triangles, reads the results back as vertex lists, and then builds the concave hull and Voronoi
' cells in managed code using fixed distance tolerances of 0.05 and 0.1.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports sellaTia.TypeLib
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports OSGeo.OSR

Module unEdGDALGeom

#Region "GDAL Coordinate transformations"

    ''' <summary>
    ''' Cache key for the two transformations below. 0 together with Nothing transformations means
    ''' none have been built yet.
    ''' </summary>
    Private SourceEPSG As Integer = 0
    Private TargetEPSG As Integer = 0
    ''' <summary>
    ''' Forward and inverse transformations for the same EPSG pair. They are always replaced
    ''' together, so they stay the inverse of each other.
    ''' </summary>
    Private CR_FromSourceToTarget As OSGeo.OSR.CoordinateTransformation = Nothing
    Private CR_FromTargetToSource As OSGeo.OSR.CoordinateTransformation = Nothing
    'kernel32 (Windows): where the native GDAL libraries are looked up; elsewhere the system's library path serves
    Private Declare Function kernel32_SetDefaultDllDirectories Lib "kernel32" Alias "SetDefaultDllDirectories" (ByVal DirectoryFlags As UInteger) As Boolean
    ''' <summary>
    ''' On other platforms AndAlso short-circuits, so kernel32 is never called and False is
    ''' returned. The shown caller ignores the result.
    ''' </summary>
    Private Function SetDefaultDllDirectories(ByVal DirectoryFlags As UInteger) As Boolean
        Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso kernel32_SetDefaultDllDirectories(DirectoryFlags)
    End Function
    Private Declare Unicode Function AddDllDirectory Lib "kernel32" (ByVal NewDirectory As String) As IntPtr
    ''' <summary>
    ''' Rebuilds only when the pair changes or nothing is built yet. For example, calling (4326,
    ''' 3857) twice builds once, and a later call with (4326, 32632) rebuilds both transformations.
    ''' </summary>
    Friend Sub SetCoordinateTransformation(ByVal inEPSG As Integer, ByVal outEPSG As Integer)
        If (SourceEPSG <> inEPSG OrElse TargetEPSG <> outEPSG OrElse CR_FromSourceToTarget Is Nothing) Then

            SourceEPSG = inEPSG
            Dim SourceSR As New OSGeo.OSR.SpatialReference("")
            SourceSR.ImportFromEPSG(SourceEPSG)
            ' With traditional GIS order, X is always the easting or longitude and Y the northing
            ' or latitude, whatever axis order the EPSG definition declares. This keeps
            ' unEdPoint.X and Y meaning the same thing for every system.
            SourceSR.SetAxisMappingStrategy(OSGeo.OSR.AxisMappingStrategy.OAMS_TRADITIONAL_GIS_ORDER)

            TargetEPSG = outEPSG
            Dim TargetSR As New OSGeo.OSR.SpatialReference("")
            TargetSR.ImportFromEPSG(TargetEPSG)
            TargetSR.SetAxisMappingStrategy(OSGeo.OSR.AxisMappingStrategy.OAMS_TRADITIONAL_GIS_ORDER)

            CR_FromSourceToTarget = New OSGeo.OSR.CoordinateTransformation(SourceSR, TargetSR)
            CR_FromTargetToSource = New OSGeo.OSR.CoordinateTransformation(TargetSR, SourceSR)
        End If
    End Sub
    ''' <summary>
    ''' Until SetCoordinateTransformation has run, the transformation is Nothing, so this returns
    ''' False and leaves the point untouched.
    ''' </summary>
    Friend Function TransformPointCoordinates_FromSourceToTarget(ByRef InOutPoint As unEdPoint) As Boolean
        Return TransformPointCoordinates(CR_FromSourceToTarget, InOutPoint)
    End Function
    Friend Function TransformPointCoordinates_FromTargetToSource(ByRef InOutPoint As unEdPoint) As Boolean
        Return TransformPointCoordinates(CR_FromTargetToSource, InOutPoint)
    End Function
    ''' <summary>
    ''' TransformPoint works in place on a three-element array, so the point is copied out and back.
    ''' Z is included so heights are transformed too.
    ''' </summary>
    Private Function TransformPointCoordinates(ByVal cr As OSGeo.OSR.CoordinateTransformation, ByRef InOutPoint As unEdPoint) As Boolean
        If cr IsNot Nothing Then
            Dim p As Double() = New Double(2) {}
            p(0) = InOutPoint.X : p(1) = InOutPoint.Y : p(2) = InOutPoint.Z
            cr.TransformPoint(p)
            InOutPoint.X = p(0) : InOutPoint.Y = p(1) : InOutPoint.Z = p(2)
            Return True
        End If
        Return False
    End Function

#End Region

#Region "functions"

    ''' <summary>
    ''' Returns True only when driver registration finished without an exception. A gdal folder
    ''' beside the executable that lacks gdal_wrap.dll gives False without trying the system's GDAL.
    ''' </summary>
    Friend Function StartUsingGdal() As Boolean
        Dim bStarted As Boolean = False
        ' Runs before any OSGeo call below, so the search setting is already in place when the
        ' native wrapper libraries are first loaded.
        SetDefaultDllDirectories(4096UI)
        Dim gdalPath As String = System.IO.Path.Combine(Application.StartupPath, "gdal")
        If System.IO.Directory.Exists(gdalPath) Then
            If System.IO.File.Exists(System.IO.Path.Combine(gdalPath, "gdal_wrap.dll")) Then
                Dim pluginsPath As String = System.IO.Path.Combine(gdalPath, "plugins")
                Dim dataPath As String = System.IO.Path.Combine(gdalPath, "data")
                Dim projSharePath As String = System.IO.Path.Combine(gdalPath, "proj7")
                projSharePath = System.IO.Path.Combine(projSharePath, "share")
                AddDllDirectory(gdalPath)
                AddDllDirectory(pluginsPath)
                Try
                    ' Each path is set both as a process environment variable, for native
                    ' components that read the environment such as PROJ with PROJ_LIB, and as a
                    ' GDAL config option. Both are set before registration, so the plugins in
                    ' GDAL_DRIVER_PATH are found when drivers register.
                    Environment.SetEnvironmentVariable("GDAL_DATA", dataPath)
                    OSGeo.GDAL.Gdal.SetConfigOption("GDAL_DATA", dataPath)
                    Environment.SetEnvironmentVariable("GDAL_DRIVER_PATH", pluginsPath)
                    OSGeo.GDAL.Gdal.SetConfigOption("GDAL_DRIVER_PATH", pluginsPath)
                    Environment.SetEnvironmentVariable("PROJ_LIB", projSharePath)
                    OSGeo.GDAL.Gdal.SetConfigOption("PROJ_LIB", projSharePath)
                    ' Both proj7 and proj7/share are searched, so PROJ finds its database in
                    ' either folder.
                    OSGeo.OSR.Osr.SetPROJSearchPaths(New String() {System.IO.Path.Combine(gdalPath, "proj7"), projSharePath})
                    OSGeo.OGR.Ogr.RegisterAll()
                    OSGeo.GDAL.Gdal.AllRegister()
                    bStarted = True
                Catch ex As Exception
                    GlobalWriteError("unEdGDALGeom:StartUsingGdal", ex, "", "unEd")
                End Try
            Else
                GlobalWriteError("unEdGDALGeom:StartUsingGdal", Nothing, String.Format("GDAL native wrapper file not found at '{0}'", System.IO.Path.Combine(gdalPath, "gdal_wrap.dll")), "unEd")
            End If
        Else
            ' No gdal folder beside the exe: the system's GDAL library serves, with its own data and PROJ paths.
            Try
                OSGeo.OGR.Ogr.RegisterAll()
                OSGeo.GDAL.Gdal.AllRegister()
                bStarted = True
            Catch ex As Exception
                ' A failure here, such as no loadable native GDAL, is logged together with the
                ' folder path that was expected.
                GlobalWriteError("unEdGDALGeom:StartUsingGdal", ex, String.Format("GDAL native directory not found at '{0}'", gdalPath), "unEd")
            End Try
        End If
        Return bStarted
    End Function

    ''' <summary>
    ''' Returns an empty list when GDAL is unusable or the hull is a multi-part or collection
    ''' geometry. For three or more non-collinear points the hull is a polygon, whose exterior ring
    ''' repeats its first vertex at the end. Collinear input gives a line, and a single point gives
    ''' that point.
    ''' </summary>
    Public Function GDAL_MakeConvexHull(ByVal points As List(Of unEdPoint)) As List(Of unEdPoint)
        'evaluating the convex hull
        Dim l_retVal As New List(Of unEdPoint)
        If bGDALUsable = True Then
            Dim geom_ConvexHull As OSGeo.OGR.Geometry = GetGDALMultipointGeometryFromPoints(points).ConvexHull()
            If geom_ConvexHull IsNot Nothing AndAlso IsSimpleGeometry(geom_ConvexHull.GetGeometryType()) Then l_retVal = GetListOfVertexesFromGDALGeometry(geom_ConvexHull)
        End If
        Return l_retVal
    End Function
    ''' <summary>
    ''' Unlike the other geometry functions, this returns Nothing rather than an empty list when
    ''' GDAL is unusable. Triangles whose smallest angle is not above const_min_angle are dropped
    ''' before the convex hull is pulled in along the remaining triangle edges.
    ''' </summary>
    Public Function GDAL_MakeConcaveHull(ByVal points As List(Of unEdPoint), Optional ByVal const_min_angle As Double = 1) As List(Of unEdPoint)
        Dim l_polyTriangles As List(Of List(Of unEdPoint)) = Nothing
        Dim l_withConvexHull As List(Of unEdPoint) = Nothing
        Dim l_retVal As List(Of unEdPoint) = Nothing
        If bGDALUsable = True Then
            l_withConvexHull = GDAL_MakeConvexHull(points)
            l_polyTriangles = RemoveTrianglesWithTooSmallInnerAngle(GDAL_DelaunayTriangulation(points), const_min_angle)
            l_retVal = UpdateConvexHullBordersToBetterComplyWithTrianglesEdges(l_polyTriangles, l_withConvexHull)
        End If
        Return l_retVal
    End Function

    ''' <summary>
    ''' Snapping tolerance is 0.01, and 0 asks for triangles as polygons rather than edges. Each
    ''' triangle comes back as a closed ring of four vertices whose index 3 repeats index 0, and
    ''' callers read only indexes 0 to 2.
    ''' </summary>
    Public Function GDAL_DelaunayTriangulation(ByVal points As List(Of unEdPoint)) As List(Of List(Of unEdPoint))
        'evaluating the Delaunay triangles
        Dim l_retVal As New List(Of List(Of unEdPoint))
        If bGDALUsable = True Then
            Dim tempMPts As New OSGeo.OGR.Geometry(wkbGeometryType.wkbMultiPoint)
            For i As Integer = 0 To points.Count - 1
                Dim temPtNode As New OSGeo.OGR.Geometry(wkbGeometryType.wkbPoint)
                temPtNode.AddPoint(points(i).X, points(i).Y, points(i).Z)
                tempMPts.AddGeometry(temPtNode)
            Next
            Dim delaun_Trngl As OSGeo.OGR.Geometry = tempMPts.DelaunayTriangulation(0.01, 0)
            If delaun_Trngl IsNot Nothing Then
                Dim geomL As OSGeo.OGR.Geometry = Nothing
                ' Parts that are not simple are skipped. The triangles' order here defines the
                ' indexes that every later lookup into the list uses.
                For i As Integer = 0 To delaun_Trngl.GetGeometryCount() - 1
                    geomL = delaun_Trngl.GetGeometryRef(i)
                    If IsSimpleGeometry(geomL.GetGeometryType()) Then
                        Dim thisTr As List(Of unEdPoint) = GetListOfVertexesFromGDALGeometry(geomL)
                        l_retVal.Add(thisTr)
                    End If
                Next
            End If
        End If
        Return l_retVal
    End Function
    ''' <summary>
    ''' Cells are built per input point from the centers of its surrounding triangles. For points on
    ''' the border, midpoints of border edges and the point itself are projected onto a buffer
    ''' around the convex hull. Each set of points becomes its convex hull, clipped to that buffer.
    ''' </summary>
    Public Function GDAL_VoronoiTessellation(ByVal points As List(Of unEdPoint), Optional ByVal const_min_angle As Double = 1) As List(Of List(Of unEdPoint))
        'evaluating the Voronoi polygons
        Dim l_retVal As New List(Of List(Of unEdPoint))
        If bGDALUsable = True Then
            '1) CLEAN DELAUNAY TRIANGLES
            Dim l_polyTriangles As List(Of List(Of unEdPoint)) = RemoveTrianglesWithTooSmallInnerAngle(GDAL_DelaunayTriangulation(points), const_min_angle)
            '2) GET TRIANGLES CENTER OF EACH TRIANGLE
            Dim l_triangleCenters As List(Of unEdPoint) = GetCenterPointsOfTriangles(l_polyTriangles)
            '3) GET CONVEX HULL 
            Dim geom_ConvexHull As OSGeo.OGR.Geometry = GetGDALMultipointGeometryFromPoints(points).ConvexHull()
            Dim l_ConvexHull As List(Of unEdPoint) = GetListOfVertexesFromGDALGeometry(geom_ConvexHull)
            '     that rebuilds the border approximately as the Delaunays' one
            Dim l_ConvHullPolyonComplyingWithTrian As List(Of unEdPoint) = UpdateConvexHullBordersToBetterComplyWithTrianglesEdges(l_polyTriangles, l_ConvexHull)
            '4) GET RADIUS OF POINT BUFFERS
            Dim bufferRadius As Double = GetAverageEdgeLengthOfTriangleList(l_polyTriangles)
            ' The buffer distance is half the average triangle edge, using 5 segments per quarter
            ' circle. For example, an average edge of 10 gives a buffer of 5.
            Dim geom_ConvHullBuffer As OSGeo.OGR.Geometry = geom_ConvexHull.Buffer(bufferRadius / 2, 5)
            Dim l_ConvHullBufferPolyon As List(Of unEdPoint) = GetListOfVertexesFromGDALGeometry(geom_ConvHullBuffer)
            '5) FOR EACH TRIANGLE FIND THE TRIANGLES WITH A VERTEX IN II'S POINTS
            Dim l_indxOfAdjacentTr As List(Of Integer)
            Dim vertexIdxOfTrInAdiacentTr As Integer = 0
            Dim vertexIdx_1_ClosOfTrInAdiacentTr As Integer = 0
            Dim vertexIdx_2_ClosOfTrInAdiacentTr As Integer = 0
            Dim closestPoint As New unEdPoint
            Dim prev_closestPoint As unEdPoint = Nothing
            Dim curr_closestPoint As unEdPoint = Nothing
            Dim l_tmpPts As New List(Of unEdPoint)
            Dim bIsBorderTr As Boolean = False
            Dim bCenterOfTrianglesInsideBuff As Boolean = False

            ' A cell is added only for points that collect more than 2 points, so the result's
            ' indexes need not line up with the indexes of points.
            For i As Integer = 0 To points.Count - 1
                l_tmpPts.Clear()
                l_indxOfAdjacentTr = GetIndexesOfTrianglesWithVertexInPoint(points(i), l_polyTriangles)
                For j As Integer = 0 To l_indxOfAdjacentTr.Count - 1
                    vertexIdxOfTrInAdiacentTr = GetIndexOfVertexInTriangle(l_polyTriangles(l_indxOfAdjacentTr(j)), points(i))
                    ' l_triangleCenters is index-aligned with l_polyTriangles, so the same
                    ' triangle index selects the triangle's center.
                    bCenterOfTrianglesInsideBuff = PointInPolygon(l_ConvHullPolyonComplyingWithTrian, l_triangleCenters(l_indxOfAdjacentTr(j)))
                    If vertexIdxOfTrInAdiacentTr > -1 Then
                        ' Gives the indexes of the triangle's two other corners, which are the far
                        ' ends of the two edges meeting at this point.
                        GetIndexesOfTriangleVertexes(vertexIdxOfTrInAdiacentTr, vertexIdx_1_ClosOfTrInAdiacentTr, vertexIdx_2_ClosOfTrInAdiacentTr)
                        l_tmpPts.Add(l_triangleCenters(l_indxOfAdjacentTr(j)))  '  in any case add the triangle center point
                        If bCenterOfTrianglesInsideBuff = True Then
                            ' Border handling applies only when this point sits, within 0.05, on a
                            ' vertex of the adjusted hull and the triangle's center lies inside
                            ' that hull.
                            If IsThePointInTheListOfVertexes(l_ConvHullPolyonComplyingWithTrian, points(i), 0.05) = True Then
                                'PF1-19 the triangle is adjacent to the border and then let's find closest points in border
                                bIsBorderTr = False
                                'EDGE 1
                                If IsTheEdgePartOfTheBorder(l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdxOfTrInAdiacentTr), l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdx_1_ClosOfTrInAdiacentTr), l_ConvHullPolyonComplyingWithTrian, 0.05) = True Then
                                    curr_closestPoint = GetMiddlePointOfSegment(l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdxOfTrInAdiacentTr), l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdx_1_ClosOfTrInAdiacentTr))
                                    ' The midpoint of a border edge is replaced by the point
                                    ' written into closestPoint on the buffer outline, which
                                    ' pushes the cell out to the buffer.
                                    PointToPolylineDistance(l_ConvHullBufferPolyon, curr_closestPoint, closestPoint, True)
                                    prev_closestPoint = New unEdPoint(closestPoint)
                                    l_tmpPts.Add(prev_closestPoint)
                                    If prev_closestPoint IsNot Nothing Then
                                        l_tmpPts.Add(prev_closestPoint)
                                    Else
                                        GlobalWriteError("unEdGDALGeom:GDAL_VoronoiTessellation", Nothing, "finding closest point: something went wrong", "unEd")
                                    End If
                                    bIsBorderTr = True
                                End If
                                'EDGE 2
                                If IsTheEdgePartOfTheBorder(l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdxOfTrInAdiacentTr), l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdx_2_ClosOfTrInAdiacentTr), l_ConvHullPolyonComplyingWithTrian, 0.05) = True Then
                                    curr_closestPoint = GetMiddlePointOfSegment(l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdxOfTrInAdiacentTr), l_polyTriangles(l_indxOfAdjacentTr(j))(vertexIdx_2_ClosOfTrInAdiacentTr))
                                    PointToPolylineDistance(l_ConvHullBufferPolyon, curr_closestPoint, closestPoint, True)
                                    prev_closestPoint = New unEdPoint(closestPoint)
                                    l_tmpPts.Add(prev_closestPoint)
                                    If prev_closestPoint IsNot Nothing Then
                                        l_tmpPts.Add(prev_closestPoint)
                                    Else
                                        GlobalWriteError("unEdGDALGeom:GDAL_VoronoiTessellation", Nothing, "finding closest point: something went wrong", "unEd")
                                    End If
                                    bIsBorderTr = True
                                End If
                                If bIsBorderTr = True Then
                                    ' Once a border edge was found, the site itself is also
                                    ' projected onto the buffer outline, so the cell reaches the
                                    ' stretch of outline in front of the point.
                                    PointToPolylineDistance(l_ConvHullBufferPolyon, points(i), closestPoint, True)
                                    prev_closestPoint = New unEdPoint(closestPoint)
                                    l_tmpPts.Add(prev_closestPoint)
                                End If
                            End If
                        End If
                    End If
                Next
                ' Fewer than three points cannot enclose an area, so such points produce no cell.
                If l_tmpPts.Count > 2 Then
                    'making a convex hull of this set of points
                    Dim polygVoronoiCell As List(Of unEdPoint) = Nothing
                    'evaluating the convex hull
                    geom_ConvexHull = GetGDALMultipointGeometryFromPoints(l_tmpPts).ConvexHull()
                    'intersectig the convex Hull Of l_tmpPts with buffer(ConvexHull, 0.5*average_triangles_edges_lenght)
                    If geom_ConvHullBuffer.Intersect(geom_ConvexHull) = True Then
                        ' Clipping keeps the cell inside the buffer. When the hull and the buffer
                        ' do not overlap, the unclipped hull is used.
                        polygVoronoiCell = GetListOfVertexesFromGDALGeometry(geom_ConvHullBuffer.Intersection(geom_ConvexHull))
                    Else
                        polygVoronoiCell = GetListOfVertexesFromGDALGeometry(geom_ConvexHull)
                    End If
                    l_retVal.Add(polygVoronoiCell)
                End If
            Next
        End If
        Return l_retVal
    End Function

    ''' <summary>
    ''' Accepts single points, lines, polygons and linear rings, including their Z and M variants.
    ''' Multi-geometries and collections give False, and callers skip them.
    ''' </summary>
    Private Function IsSimpleGeometry(ByVal geom_type As OSGeo.OGR.wkbGeometryType) As Boolean
        Dim l_ret As Boolean = False
        Select Case geom_type
            Case OSGeo.OGR.wkbGeometryType.wkbPoint, OSGeo.OGR.wkbGeometryType.wkbPoint25D, OSGeo.OGR.wkbGeometryType.wkbPointM, OSGeo.OGR.wkbGeometryType.wkbPointZM, _
                 OSGeo.OGR.wkbGeometryType.wkbLineString, OSGeo.OGR.wkbGeometryType.wkbLineString25D, OSGeo.OGR.wkbGeometryType.wkbLineStringM, OSGeo.OGR.wkbGeometryType.wkbLineStringZM, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygon, OSGeo.OGR.wkbGeometryType.wkbPolygon25D, OSGeo.OGR.wkbGeometryType.wkbPolygonM, OSGeo.OGR.wkbGeometryType.wkbPolygonZM
                l_ret = True
            Case OSGeo.OGR.wkbGeometryType.wkbLinearRing
                l_ret = True
        End Select
        Return l_ret
    End Function

    ''' <summary>
    ''' A polygon yields only its exterior ring, so holes are dropped. Other types are read point by
    ''' point: a point gives one vertex, and a collection, which has no points of its own, gives an
    ''' empty list. 2D sources give Z as 0.
    ''' </summary>
    Private Function GetListOfVertexesFromGDALGeometry(ByVal geom As OSGeo.OGR.Geometry) As List(Of unEdPoint)
        Dim polyg_borderPoints As List(Of unEdPoint) = Nothing
        Dim vt As Double() = New Double(2) {}
        Select Case geom.GetGeometryType
            Case OSGeo.OGR.wkbGeometryType.wkbPolygon, OSGeo.OGR.wkbGeometryType.wkbPolygon25D, OSGeo.OGR.wkbGeometryType.wkbPolygonM, OSGeo.OGR.wkbGeometryType.wkbPolygonZM
                'the first parameter the LinearRing describing the border of the polygon
                polyg_borderPoints = GetListOfVertexesFromGDALGeometry(geom.GetGeometryRef(0))
            Case Else
                'e.g. wkbLinearRing, wkbLinearRing25D, wkbLineString, wkbLineString25D
                polyg_borderPoints = New List(Of unEdPoint)
                For i As Integer = 0 To geom.GetPointCount - 1
                    geom.GetPoint(i, vt)
                    polyg_borderPoints.Add(New unEdPoint(vt(0), vt(1), vt(2)))
                Next
        End Select

        Return polyg_borderPoints
    End Function
    ''' <summary>
    ''' Each point becomes its own child point geometry, with Z kept.
    ''' </summary>
    Private Function GetGDALMultipointGeometryFromPoints(ByVal points As List(Of unEdPoint)) As OSGeo.OGR.Geometry
        Dim multiP As New OSGeo.OGR.Geometry(wkbGeometryType.wkbMultiPoint)
        For i As Integer = 0 To points.Count - 1
            Dim temPtNode As New OSGeo.OGR.Geometry(wkbGeometryType.wkbPoint)
            temPtNode.AddPoint(points(i).X, points(i).Y, points(i).Z)
            multiP.AddGeometry(temPtNode)
        Next
        Return multiP
    End Function
    ''' <summary>
    ''' Closes the ring only when the first and last vertices are more than 0.01 apart. The list
    ''' must hold at least one vertex.
    ''' </summary>
    Private Function GetGDALPolygonGeometryFromListOfVertexes(vertex_list As List(Of unEdPoint)) As OSGeo.OGR.Geometry
        Dim tempPolyg As New OSGeo.OGR.Geometry(wkbGeometryType.wkbPolygon)
        Dim tempLineString As New OSGeo.OGR.Geometry(wkbGeometryType.wkbLinearRing)
        For i As Integer = 0 To vertex_list.Count - 1
            tempLineString.AddPoint(vertex_list(i).X, vertex_list(i).Y, vertex_list(i).Z)
        Next
        If PointToPointDistance(vertex_list(0), vertex_list(vertex_list.Count - 1), False) > 0.01 Then tempLineString.AddPoint(vertex_list(0).X, vertex_list(0).Y, vertex_list(0).Z)
        tempPolyg.AddGeometry(tempLineString)
        Return tempPolyg
    End Function
    ''' <summary>
    ''' Entry i is the center of triangle i, and GDAL_VoronoiTessellation relies on this alignment.
    ''' Only the first three vertices of each triangle are read.
    ''' </summary>
    Private Function GetCenterPointsOfTriangles(ByVal list_of_triangles As List(Of List(Of unEdPoint))) As List(Of unEdPoint)
        Dim l_retVal As New List(Of unEdPoint)
        For i As Integer = 0 To list_of_triangles.Count - 1
            Dim ptC As unEdPoint = GetCenterPointOfTriangle(list_of_triangles(i)(0), list_of_triangles(i)(1), list_of_triangles(i)(2), 1)
            l_retVal.Add(ptC)
        Next
        Return l_retVal
    End Function
    ''' <summary>
    ''' Keeps a triangle only if its smallest angle is strictly greater than const_min_angle. With
    ''' the default of 1, a triangle whose smallest angle is 0.5 or exactly 1 is dropped.
    ''' </summary>
    Private Function RemoveTrianglesWithTooSmallInnerAngle(ByVal list_of_triangles As List(Of List(Of unEdPoint)), Optional ByVal const_min_angle As Double = 1) As List(Of List(Of unEdPoint))
        Dim l_retVal As New List(Of List(Of unEdPoint))
        Dim curr_min_angle As Double = 0.0
        For i As Integer = 0 To list_of_triangles.Count - 1
            curr_min_angle = GetMinInnerAngleOfTriangle(list_of_triangles(i))
            If const_min_angle < curr_min_angle Then l_retVal.Add(list_of_triangles(i))
        Next
        Return l_retVal
    End Function

    ''' <summary>
    ''' For each convex hull edge, walks from one hull vertex to the next along triangle edges. At
    ''' each step it picks the neighbouring vertex that turns furthest toward the inside, so the
    ''' border follows the triangulation instead of cutting straight across. Each hull vertex must
    ''' be a corner of some remaining triangle.
    ''' </summary>
    Private Function UpdateConvexHullBordersToBetterComplyWithTrianglesEdges(ByVal list_of_triangles As List(Of List(Of unEdPoint)), ByVal convex_hull As List(Of unEdPoint)) As List(Of unEdPoint)
        Dim list_retVal As New List(Of unEdPoint)
        Dim delaunayTrianglesAmbientingPoint As List(Of Integer)
        Dim pointsToConsider As New List(Of unEdPoint)
        Dim triangIndex1 As Integer = 0
        Dim triangIndex2 As Integer = 0
        Dim triangIndex3 As Integer = 0
        Dim angle_1 As Double = 0.0
        Dim angle_2 As Double = 0.0
        Dim min_diff As Double = 0.0
        Dim dist_curr_next As Double = 0.0
        ' This is the last index, not the count. The loop wraps: at i = 0 the predecessor comes
        ' from the last index, and at the last i the successor is index 0.
        Dim NumOfVertOfConvexHull As Integer = convex_hull.Count - 1
        Dim indexOfSmallestVariationAngle As Integer = 0
        'PF1-19 bug solved: added as first angle of the ConvexHull
        list_retVal.Add(convex_hull(0))
        For i As Integer = 0 To NumOfVertOfConvexHull
            'Point_0 is the preceding
            Dim Point_0 As unEdPoint
            If i = 0 Then Point_0 = convex_hull(NumOfVertOfConvexHull) Else Point_0 = convex_hull(i - 1)
            'Point_1 is the currently looking at
            Dim Point_1 As unEdPoint = convex_hull(i)
            Dim Point_2 As unEdPoint
            If i = NumOfVertOfConvexHull Then Point_2 = convex_hull(0) Else Point_2 = convex_hull(i + 1)
            ' Point_0 starts as the hull's preceding vertex and then follows the walk, so every
            ' candidate angle is measured from the direction just walked, turning towards the
            ' inside of the hull; the candidate turned furthest is the next border vertex.
            Dim inside_is_counterclockwise As Boolean = GetAngleBetweenThreePoints_Oriented(Point_0, Point_1, Point_2) < 180
            Do
                '                                next point
                delaunayTrianglesAmbientingPoint = GetIndexesOfTrianglesWithVertexInPoint(Point_1, list_of_triangles)
                'get list of vertexes to consider
                pointsToConsider.Clear()
                ' Candidates are the other two corners of every triangle that touches Point_1,
                ' deduplicated at 0.05.
                For tri As Integer = 0 To delaunayTrianglesAmbientingPoint.Count - 1
                    triangIndex1 = GetIndexOfVertexInTriangle(list_of_triangles(delaunayTrianglesAmbientingPoint(tri)), Point_1)
                    If triangIndex1 > -1 Then
                        GetIndexesOfTriangleVertexes(triangIndex1, triangIndex2, triangIndex3)
                        If Not IsThePointInTheListOfVertexes(pointsToConsider, list_of_triangles(delaunayTrianglesAmbientingPoint(tri))(triangIndex2), 0.05) Then pointsToConsider.Add(list_of_triangles(delaunayTrianglesAmbientingPoint(tri))(triangIndex2))
                        If Not IsThePointInTheListOfVertexes(pointsToConsider, list_of_triangles(delaunayTrianglesAmbientingPoint(tri))(triangIndex3), 0.05) Then pointsToConsider.Add(list_of_triangles(delaunayTrianglesAmbientingPoint(tri))(triangIndex3))
                    End If
                Next
                'does PointsToConsider contain point_2? If yes, than we have to just link them!
                If IsThePointInTheListOfVertexes(pointsToConsider, Point_2, 0.05) = True Then
                    list_retVal.Add(Point_2)
                    dist_curr_next = 0
                    ' Continue Do jumps to the Loop Until test, and the distance of 0 ends the
                    ' walk for this hull edge.
                    Continue Do
                End If
                angle_1 = GetAngleBetweenThreePoints(Point_0, Point_1, Point_2)  ' convex hull's angle
                For k As Integer = 0 To pointsToConsider.Count - 1
                    angle_2 = GetAngleBetweenThreePoints_Oriented(Point_0, Point_1, pointsToConsider(k))
                    ' Mirroring makes a larger angle always mean a turn further toward the inside,
                    ' whichever way the hull runs. For example, an oriented 300 becomes 60.
                    If Not inside_is_counterclockwise Then angle_2 = 360 - angle_2
                    ' The point just walked from is never the next one.
                    If PointToPointDistance(Point_0, pointsToConsider(k), False) < 0.05 Then angle_2 = 0
                    'makes sure the angle dif is minimal and the PointsToConsider in on the right side of the convex hull
                    If k = 0 Then
                        ' The first candidate seeds the minimum, so some candidate is always
                        ' selected.
                        min_diff = angle_1 - angle_2 : indexOfSmallestVariationAngle = 0
                    End If
                    ' The smallest difference belongs to the largest angle_2. For example, with
                    ' angle_1 = 90 and candidates at 30 and 120, the differences are 60 and -30,
                    ' so 120 wins.
                    If (angle_1 - angle_2) < min_diff Then
                        min_diff = angle_1 - angle_2 : indexOfSmallestVariationAngle = k
                    End If
                Next
                ' Advancing keeps Point_0 as the vertex just left, so the next angles are measured
                ' from the direction just walked.
                Point_0 = Point_1
                Point_1 = pointsToConsider(indexOfSmallestVariationAngle)
                list_retVal.Add(Point_1)
                ' The walk ends when the chosen vertex is within 0.05 of Point_2. That vertex has
                ' already been appended as Point_1.
                dist_curr_next = PointToPointDistance(Point_1, Point_2, False)
            Loop Until dist_curr_next <= 0.05
        Next
        Return list_retVal
    End Function
    ''' <summary>
    ''' index_1 is the previous corner and index_2 the next one, taken cyclically: 0 gives 2 and 1,
    ''' 1 gives 0 and 2, 2 gives 1 and 0. Any other value leaves both outputs unchanged.
    ''' </summary>
    Private Sub GetIndexesOfTriangleVertexes(ByVal vertex_index As Integer, ByRef index_1 As Integer, ByRef index_2 As Integer)
        If vertex_index = 0 Then
            index_1 = 2 : index_2 = 1
        ElseIf vertex_index = 1 Then
            index_1 = 0 : index_2 = 2
        ElseIf vertex_index = 2 Then
            index_1 = 1 : index_2 = 0
        End If
    End Sub
    ''' <summary>
    ''' Uses a wider tolerance of 0.1 than the 0.05 used elsewhere. The ElseIf chain adds each
    ''' triangle at most once, and only corners 0 to 2 are tested.
    ''' </summary>
    Private Function GetIndexesOfTrianglesWithVertexInPoint(ByVal pt As unEdPoint, ByVal list_of_triangles As List(Of List(Of unEdPoint))) As List(Of Integer)
        Dim l_retVal As New List(Of Integer)
        For i As Integer = 0 To list_of_triangles.Count - 1
            If PointToPointDistance(pt, list_of_triangles(i)(0), False) < 0.1 Then
                l_retVal.Add(i)
            ElseIf PointToPointDistance(pt, list_of_triangles(i)(1), False) < 0.1 Then
                l_retVal.Add(i)
            ElseIf PointToPointDistance(pt, list_of_triangles(i)(2), False) < 0.1 Then
                l_retVal.Add(i)
            End If
        Next
        Return l_retVal
    End Function

    ''' <summary>
    ''' Not an arithmetic mean: each triangle's average is halved into the running value, so later
    ''' triangles weigh more. For example, 2, 4 and 6 give 3 and then 4.5, not 4. An empty list
    ''' returns 0.0.
    ''' </summary>
    Private Function GetAverageEdgeLengthOfTriangleList(ByVal list_of_triangles As List(Of List(Of unEdPoint))) As Double
        Dim maxOfMax As Double = -1.0
        Dim minOfMin As Double = 1000000
        Dim averageOfAverage As Double = 0.0
        Dim max_d As Double = -1.0
        Dim min_d As Double = 1000000
        Dim average_d As Double = 0.0
        For i As Integer = 0 To list_of_triangles.Count - 1
            FillTriangleEdgesLengthStatistics(list_of_triangles(i), max_d, min_d, average_d)
            If i = 0 Then
                maxOfMax = max_d : minOfMin = min_d : averageOfAverage = average_d
            Else
                If maxOfMax < max_d Then maxOfMax = max_d
                If minOfMin > min_d Then minOfMin = min_d
                averageOfAverage = (averageOfAverage + average_d) / 2
            End If
        Next
        Return averageOfAverage
    End Function
    ''' <summary>
    ''' Overwrites all three outputs. The running average weighs the edges as a/4 + b/4 + c/2, so
    ''' edges 3, 4 and 5 give 3.5 and then 4.25.
    ''' </summary>
    Private Sub FillTriangleEdgesLengthStatistics(ByVal triangle As List(Of unEdPoint), ByRef max_d As Double, ByRef min_d As Double, ByRef average_d As Double)
        Dim tmp_dist As Double = PointToPointDistance(triangle(0), triangle(1), False)
        max_d = tmp_dist : min_d = tmp_dist : average_d = tmp_dist
        tmp_dist = PointToPointDistance(triangle(0), triangle(2), False)
        If max_d < tmp_dist Then max_d = tmp_dist
        If min_d > tmp_dist Then min_d = tmp_dist
        average_d = (average_d + tmp_dist) / 2
        tmp_dist = PointToPointDistance(triangle(1), triangle(2), False)
        If max_d < tmp_dist Then max_d = tmp_dist
        If min_d > tmp_dist Then min_d = tmp_dist
        average_d = (average_d + tmp_dist) / 2
    End Sub
    ''' <summary>
    ''' In each call the middle argument is the corner where the angle is measured, so all three
    ''' corners are covered.
    ''' </summary>
    Friend Function GetMinInnerAngleOfTriangle(ByVal triangle As List(Of unEdPoint)) As Double
        Dim angle_at_vertex As Double = GetAngleBetweenThreePoints(triangle(2), triangle(0), triangle(1))
        Dim min_angle As Double = angle_at_vertex
        angle_at_vertex = GetAngleBetweenThreePoints(triangle(0), triangle(1), triangle(2))
        If min_angle > angle_at_vertex Then min_angle = angle_at_vertex
        angle_at_vertex = GetAngleBetweenThreePoints(triangle(1), triangle(2), triangle(0))
        If min_angle > angle_at_vertex Then min_angle = angle_at_vertex
        Return min_angle
    End Function
    ''' <summary>
    ''' The distance test is inclusive and stops at the first match. A Nothing or empty list gives
    ''' False.
    ''' </summary>
    Private Function IsThePointInTheListOfVertexes(ByVal pol As List(Of unEdPoint), ByVal pt As unEdPoint, ByVal min_dist As Double) As Boolean
        Dim bTheVertexIsInBorder As Boolean = False
        If pol IsNot Nothing AndAlso pol.Count > 0 Then
            For i As Integer = 0 To pol.Count - 1
                If Math.Abs(PointToPointDistance(pol(i), pt, False)) <= min_dist Then
                    bTheVertexIsInBorder = True
                    Exit For
                End If
            Next
        End If
        Return bTheVertexIsInBorder
    End Function
    ''' <summary>
    ''' Both endpoints must match border vertices, and the edge's midpoint must lie strictly within
    ''' min_dist of the border outline. The midpoint test tells a border edge apart from a diagonal
    ''' that joins two border vertices across the inside.
    ''' </summary>
    Private Function IsTheEdgePartOfTheBorder(ByVal edge_pt_0 As unEdPoint, ByVal edge_pt_1 As unEdPoint, ByVal border_pol As List(Of unEdPoint), ByVal min_dist As Double) As Boolean
        Dim bIsTheEdgePartOfTheBorder As Boolean = IsThePointInTheListOfVertexes(border_pol, edge_pt_0, min_dist)
        If bIsTheEdgePartOfTheBorder = True Then
            bIsTheEdgePartOfTheBorder = IsThePointInTheListOfVertexes(border_pol, edge_pt_1, min_dist)
            If bIsTheEdgePartOfTheBorder = True Then
                'are the two points sequential in the border?
                Dim middlePt As unEdPoint = GetMiddlePointOfSegment(edge_pt_0, edge_pt_1)
                Dim closestPoint As New unEdPoint
                If PointToPolylineDistance(border_pol, middlePt, closestPoint, True) < min_dist Then
                    bIsTheEdgePartOfTheBorder = True
                Else
                    bIsTheEdgePartOfTheBorder = False
                End If
            End If
        End If
        Return bIsTheEdgePartOfTheBorder
    End Function

#End Region


End Module
