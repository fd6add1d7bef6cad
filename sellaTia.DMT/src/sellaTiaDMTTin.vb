' Holds a terrain model as two shared lists: points, and triangles that refer to those points by
' index. It loads, queries and measures that model. LoadDMTModel picks a reader by file extension.
' For text files it reads X Y Z rows, drops near-duplicate points, sorts them by X and passes them
' to sellaTiaDMTDelaunay to build the triangles. GetZValue and GetIndexOfBoundingTriangle find a
' triangle containing a plan position through IsInTriangle and WhichSide, and PlanePoint
' interpolates a height on it. MakeConvexHull wraps any point list with a culled Jarvis march, and
' GetLineIntersectionsWithTriangles collects where a segment crosses triangle edges.
Imports sellaTia.TypeLib
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Module sellaTiaDMTTin

    ''' <summary>
    ''' Point store filled by LoadListOfPointsFromTextFile or by the atlas FillTinData call.
    ''' Triangles hold indices into it, so after triangulation its order and count must stay as they
    ''' are, or every vv0, vv1 and vv2 reference lands on a different point.
    ''' </summary>
    Public ListOfPoints As New List(Of unEdPoint)
    ''' <summary>
    ''' Each triangle here holds three indices into ListOfPoints, so it is only meaningful together
    ''' with the point list it was built from.
    ''' </summary>
    Public ListOfTriangles As New List(Of cTriangle)

    ''' <summary>
    ''' Chooses a loader from the file extension, compared in upper case so '.txt' and '.TXT' both
    ''' match; any other extension does nothing. Each branch brackets its work with status text and
    ''' StartProgress/EndProgress calls. Any exception is logged and swallowed, so callers never see
    ''' it.
    ''' </summary>
    Public Sub LoadDMTModel(ByVal strFileName As String)

        Try

            '1. check file extension for supported formats
            Select Case My.Computer.FileSystem.GetFileInfo(strFileName).Extension.ToUpper
                Case ".TRJ"
                    Dim theAtlas As New unEdDMTAtlas
                    If theAtlas IsNot Nothing Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_loading_atlas_model"))
                        unEdService.StartProgress()
                        ' The atlas fills the shared lists only when its own read succeeds;
                        ' otherwise they keep whatever they held before.
                        If theAtlas.ReadAtlasTinFilesDirectly(strFileName) Then
                            theAtlas.FillTinData(ListOfPoints, ListOfTriangles)
                        End If
                        unEdService.EndProgress()
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_atlas_model_loaded"))
                    End If
                    theAtlas = Nothing
                ' These three branches run the format's loader between the status messages and do
                ' not test whether anything was read.
                Case ".XML"
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_loading_landxml_surface"))
                    unEdService.StartProgress()
                    LoadLandXmlFile(strFileName)
                    unEdService.EndProgress()
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_landxml_surface_loaded"))
                Case ".SHP"
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_loading_shp_surface"))
                    unEdService.StartProgress()
                    OpenSHPFile(strFileName)
                    unEdService.EndProgress()
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_shp_surface_loaded"))
                Case ".TIF", ".TIFF"
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_loading_geotiff"))
                    unEdService.StartProgress()
                    OpenGeoTiffFile(strFileName)
                    unEdService.EndProgress()
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_geotiff_loaded"))

                Case ".TXT"
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_loading_source_text_file_data"))
                    unEdService.StartProgress()
                    LoadListOfPointsFromTextFile(strFileName)
                    ' Triangulation runs only when at least one point was read. An empty or
                    ' unopenable file ends with the not-created status and leaves both lists
                    ' empty, because the reader cleared them before opening the file.
                    If ListOfPoints.Count > 0 Then
                        unEdService.EndProgress()
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_creating_dem"))
                        unEdService.StartProgress()
                        ' Duplicates are removed and the list is sorted by X before Triangulate.
                        ' The triangles store indices into this list, so any reordering after that
                        ' call would break them.
                        CheckPointsDuplicity()
                        ListOfPoints.Sort(AddressOf CompareSellaTiaPointsByX)
                        Dim theDelaunay As New sellaTiaDMTDelaunay
                        theDelaunay.Triangulate(ListOfPoints, ListOfTriangles)
                        unEdService.EndProgress()
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_tin_created"))
                    Else
                        unEdService.EndProgress()
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_tin_not_created"))
                    End If
            End Select

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:LoadDMTModel", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds ListOfPoints from a whitespace-separated text file. It also empties ListOfTriangles
    ''' so no stale triangles point into the new list. Lines of any width other than three or four
    ''' columns, including blank lines, are dropped.
    ''' </summary>
    Private Sub LoadListOfPointsFromTextFile(ByVal strFileName As String)

        Try

            ListOfPoints.Clear()
            ListOfTriangles.Clear()
            '1. Read file content
            Dim theReader As New StreamReader(strFileName, System.Text.Encoding.Default, True)
            ' The whole file is split on Environment.NewLine, so a trailing line break yields a
            ' final empty entry. That entry splits to zero columns and is skipped.
            Dim arrList() As String = Regex.Split(theReader.ReadToEnd, Environment.NewLine)
            theReader.Close()
            theReader.Dispose()

            '2. Process file content
            If arrList.Length > 0 Then

                Dim separators() As String = {" ", vbTab.ToString}

                Dim columns() As String
                Dim lines_cnt As Integer = arrList.Length - 1
                Dim percent As Integer = 0
                Dim point_legal As Boolean = False
                Dim legal_number As String = String.Empty
                For i = 0 To lines_cnt

                    '2.1 display progress message
                    percent = CInt((100 * (i + 1)) / (lines_cnt + 1))
                    ' With 4 lines the progress goes 25, 50, 75, 100. When a header is skipped,
                    ' the step for the second line is not reported on its own.
                    unEdService.ProgressValue(percent)

                    columns = arrList(i).Split(separators, StringSplitOptions.RemoveEmptyEntries)

                    '2.2 skipping the header
                    If i = 0 Then
                        Dim dblColumn As Double = 0
                        If columns.Length < 2 OrElse Not Double.TryParse(StringToNumber(columns(1)), dblColumn) Then
                            ' This changes the For counter itself, so the following Next continues
                            ' after the second line rather than visiting it again.
                            i += 1
                            If i > lines_cnt Then Exit For
                            columns = arrList(i).Split(separators, StringSplitOptions.RemoveEmptyEntries)
                        End If
                    End If
                    point_legal = False

                    Dim p As New unEdPoint

                    If columns.Length = 3 Then
                        ' A column is taken only when StringToNumber returns a number. One rejected
                        ' column skips the whole line through Continue For.
                        legal_number = StringToNumber(columns(0))
                        If IsNumeric(legal_number) Then p.X = CDbl(legal_number) Else Continue For
                        legal_number = StringToNumber(columns(1))
                        If IsNumeric(legal_number) Then p.Y = CDbl(legal_number) Else Continue For
                        legal_number = StringToNumber(columns(2))
                        If IsNumeric(legal_number) Then p.Z = CDbl(legal_number) Else Continue For
                        point_legal = True
                    ElseIf columns.Length = 4 Then
                        ' In a four-column line the first column is never read; the remaining
                        ' three become X, Y and Z.
                        legal_number = StringToNumber(columns(1))
                        If IsNumeric(legal_number) Then p.X = CDbl(legal_number) Else Continue For
                        legal_number = StringToNumber(columns(2))
                        If IsNumeric(legal_number) Then p.Y = CDbl(legal_number) Else Continue For
                        legal_number = StringToNumber(columns(3))
                        If IsNumeric(legal_number) Then p.Z = CDbl(legal_number) Else Continue For
                        point_legal = True
                    End If
                    '2.3 add point to list of all points
                    If point_legal Then ListOfPoints.Add(p)
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:LoadListOfPointsFromTextFile", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Orders points by ascending X for List.Sort; points with equal X may end up in any relative
    ''' order.
    ''' </summary>
    Private Function CompareSellaTiaPointsByX(ByVal p1 As unEdPoint, ByVal p2 As unEdPoint) As Integer
        Return p1.X.CompareTo(p2.X)
    End Function

    ''' <summary>
    ''' Removes points that lie within 0.001 coordinate units, in 3D, of a point that is kept. Every
    ''' pair is compared, so the cost grows with the square of the point count. A point not yet
    ''' marked marks every other point close to it, and marked points are later skipped as i, so the
    ''' first point of a close group survives. Example: if points 3 and 8 are 0.0005 apart, i=3
    ''' marks 8 and point 3 stays.
    ''' </summary>
    Private Sub CheckPointsDuplicity()

        Try

            '1.items to remove
            Dim lastIndex As Integer = ListOfPoints.Count - 1
            Dim tolerance As Double = 1 / 1000
            Dim list_of_duplicities As New List(Of Integer)
            For i = 0 To lastIndex
                For j = 0 To lastIndex
                    '1.1 skipping the pair if it is the same
                    If i = j Then Continue For
                    '1.2 check pair of points (i and j) based on their distance
                    If list_of_duplicities.Contains(i) Then Continue For
                    ' Passing True includes Z, so two points with the same X and Y but heights
                    ' 0.001 or more apart are both kept.
                    If PointToPointDistance(ListOfPoints(i), ListOfPoints(j), True) < tolerance Then
                        If list_of_duplicities.Contains(j) Then Continue For
                        list_of_duplicities.Add(j)
                    End If
                Next
            Next
            '2.remove repeated items 
            If list_of_duplicities.Count > 0 Then
                '2.1 sort list of duplicitities and reverse order
                list_of_duplicities.Sort()
                ' Indices are removed from highest to lowest, so each RemoveAt leaves the
                ' positions still to be removed unchanged; ascending removal would shift them.
                list_of_duplicities.Reverse()
                '2.2 removing duplicities
                lastIndex = list_of_duplicities.Count - 1
                For i = 0 To lastIndex
                    ListOfPoints.RemoveAt(list_of_duplicities(i))
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:CheckPointsDuplicity", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Euclidean distance in plan, or in 3D when Use3D is set. For example, (0,0,0) to (3,4,12)
    ''' gives 5 in plan and 13 in 3D.
    ''' </summary>
    Private Function PointToPointDistance(ByVal p1 As unEdPoint, ByVal p2 As unEdPoint, Optional ByVal Use3D As Boolean = False) As Double
        Dim dist As Double = (p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2
        If Use3D Then dist += (p1.Z - p2.Z) ^ 2
        Return Math.Sqrt(dist)
    End Function

    ''' <summary>
    ''' Builds a localized summary of the model. Template dmt_info_0 receives {0} a newline, {1} the
    ''' point count, {2} to {5} minimum X, maximum X, minimum Y and maximum Y, and {6} the triangle
    ''' count. dmt_info_1 gets the same without the triangle count. dmt_info_2 is used without
    ''' arguments when there are no points.
    ''' </summary>
    Public Function GetDMTInfo() As String

        Dim result As String
        
        If ListOfPoints.Count > 0 Then
            Dim minimum_x As Double = ListOfPoints.Min(Function(p) p.X)
            Dim minimum_y As Double = ListOfPoints.Min(Function(p) p.Y)

            Dim maximum_x As Double = ListOfPoints.Max(Function(p) p.X)
            Dim maximum_y As Double = ListOfPoints.Max(Function(p) p.Y)

            If ListOfTriangles.Count > 0 Then
                result = String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.dmt_info_0"), vbNewLine, ListOfPoints.Count, minimum_x, maximum_x, minimum_y, maximum_y, ListOfTriangles.Count)
            Else
                result = String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.dmt_info_1"), vbNewLine, ListOfPoints.Count, minimum_x, maximum_x, minimum_y, maximum_y)
            End If
        Else
            result = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.dmt_info_2")
        End If

        Return result

    End Function

#Region "GET Z VALUE"

    ''' <summary>
    ''' Returns the surface height at a plan position, rounded to two decimals, from the first
    ''' triangle in list order that contains it; the search is linear over all triangles. It returns
    ''' 0 when the position is outside every triangle, when either list is empty, when the
    ''' containing triangle is flat in plan, and after a logged error. A returned 0 therefore cannot
    ''' be told apart from a real height of 0.
    ''' </summary>
    Public Function GetZValue(ByVal x As Double, ByVal y As Double) As Double

        Try

            If ListOfPoints.Count > 0 AndAlso ListOfTriangles.Count > 0 Then
                For i = 0 To ListOfTriangles.Count - 1
                    If IsInTriangle(x, y, ListOfTriangles(i)) Then Return Math.Round(PlanePoint(x, y, ListOfPoints(ListOfTriangles(i).vv0), ListOfPoints(ListOfTriangles(i).vv1), ListOfPoints(ListOfTriangles(i).vv2)), 2)
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:GetZValue", ex)
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Searches triangles from the last down to index 1 and returns the first match, so where
    ''' triangles share an edge the higher index wins. Index 0 is not tested in the loop. A result
    ''' of 0 is returned when no triangle from 1 upward contains the point, when either list is
    ''' empty, or after a logged error.
    ''' </summary>
    Public Function GetIndexOfBoundingTriangle(ByVal x As Double, ByVal y As Double) As Integer

        Try
            If ListOfPoints.Count > 0 AndAlso ListOfTriangles.Count > 0 Then
                For i = ListOfTriangles.Count - 1 To 1 Step -1
                    If IsInTriangle(x, y, ListOfTriangles(i)) Then Return i
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:BoundingTriangle", ex)
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Tests the edges in the cyclic order a to b, b to c, c to a, so a point inside gets the same
    ''' sign from all three edges whichever way the triangle winds. A zero means the point lies
    ''' within the WhichSide tolerance of that edge's line. A point on an edge (one zero, other two
    ''' equal) or at a vertex (two zeros) therefore counts as inside.
    ''' </summary>
    Private Function IsInTriangle(ByVal x As Double, ByVal y As Double, ByVal theTriangle As cTriangle) As Boolean

        Try

            ' Get the triangle's vertices.
            Dim a As unEdPoint = ListOfPoints(theTriangle.vv0)
            Dim b As unEdPoint = ListOfPoints(theTriangle.vv1)
            Dim c As unEdPoint = ListOfPoints(theTriangle.vv2)
            ' See on which sides of the triangle's legs the point lies.
            Dim which_ab As Integer = WhichSide(x, y, a, b)
            Dim which_bc As Integer = WhichSide(x, y, b, c)
            Dim which_ac As Integer = WhichSide(x, y, c, a)
            ' See if the signs are all zero or all nonzero.
            If (which_ab = 0 And which_bc = 0) Then Return True
            If (which_ab = 0 And which_ac = 0) Then Return True
            If (which_bc = 0 And which_ac = 0) Then Return True
            If (which_ab = 0 And which_bc = which_ac) Then Return True
            If (which_bc = 0 And which_ab = which_ac) Then Return True
            If (which_ac = 0 And which_ab = which_bc) Then Return True
            If (which_ab = which_bc And which_bc = which_ac) Then Return True

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:IsInTriangle", ex)
        End Try

        Return False

    End Function

    ' See if a point lies above/below or on a segment between two vertices.
    Private Function WhichSide(ByVal x As Double, ByVal y As Double, ByVal vertex1 As unEdPoint, ByVal vertex2 As unEdPoint) As Integer

        Try

            ' This is the 2D cross product of the edge vector with the vector from vertex1 to the
            ' point. It is positive when the point lies left of the directed edge with Y pointing
            ' up, which is reported as -1. The ±0.001 band applies to the product, which scales
            ' with edge length: on an edge 100 units long, a point less than 0.00001 units off the
            ' line counts as on it.
            Dim result As Double = (y - vertex1.Y) * (vertex2.X - vertex1.X)
            result -= (vertex2.Y - vertex1.Y) * (x - vertex1.X)
            If (result > 0.001) Then Return -1
            If (-0.001 < result And result < 0.001) Then Return 0
            Return 1

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTTin:WhichSide", ex)
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Finds the plane A*x + B*y + C*z + D = 0 through the three points, where (A, B, C) is the
    ''' normal, and solves it for z. C is twice the signed plan area, so near zero means a
    ''' degenerate or vertical triangle and 0 is returned. Example: (0,0,0), (1,0,1), (0,1,2) give
    ''' A=-1, B=-2, C=1, D=0, so z = x + 2y and (0.5, 0.25) yields 1.
    ''' </summary>
    Private Function PlanePoint(ByVal x As Double, ByVal y As Double, ByVal p1 As unEdPoint, ByVal p2 As unEdPoint, ByVal p3 As unEdPoint) As Double

        Try

            Dim A As Double = p1.Y * (p2.Z - p3.Z) + p2.Y * (p3.Z - p1.Z) + p3.Y * (p1.Z - p2.Z)
            Dim B As Double = p1.Z * (p2.X - p3.X) + p2.Z * (p3.X - p1.X) + p3.Z * (p1.X - p2.X)
            Dim C As Double = p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y)
            Dim D As Double = -p1.X * (p2.Y * p3.Z - p3.Y * p2.Z) - p2.X * (p3.Y * p1.Z - p1.Y * p3.Z) - p3.X * (p1.Y * p2.Z - p2.Y * p1.Z)

            If Math.Abs(C) > 0.0001 Then Return -(A * x + B * y + D) / C

        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTDelaunay:PlanePoint", ex)
        End Try

        Return 0

    End Function

#End Region

#Region "CONVEX HULL"

    ''' <summary>
    ''' Returns the hull vertices, starting at the point with the smallest Y (smallest X on ties)
    ''' and continuing in increasing AngleValue order. The caller's list is not altered, because
    ''' points is replaced by the new list from HullCull and removals act on that copy. The list
    ''' must hold at least one point, since points(0) is read without a check.
    ''' </summary>
    Public Function MakeConvexHull(ByVal points As List(Of unEdPoint)) As List(Of unEdPoint)

        ' Cull.
        points = HullCull(points)

        ' Find the lowest point.
        Dim lowest As unEdPoint = points(0)
        For Each pt As unEdPoint In points
            If (pt.Y < lowest.Y OrElse _
                (pt.Y = lowest.Y AndAlso pt.X < lowest.X)) _
                Then lowest = pt
        Next pt

        ' Make a list to hold the result.
        Dim result As New List(Of unEdPoint)

        ' Add the lowest point.
        result.Add(lowest)
        points.Remove(lowest)

        ' Perform the Jarvis March.
        Dim prev_angle As Double = 0
        Dim best_pt As unEdPoint
        ' Each pass picks, among the remaining points, the one with the smallest angle from the
        ' last hull point that is not below the previous angle, so the walk only turns one way. It
        ' stops when the angle back to the first point is at least prev_angle and no larger than
        ' the best candidate. Equal angles favour closing the hull.
        Do
            ' Find the point with the smallest angle
            ' to the last point on the hull.
            best_pt = Nothing

            ' 360 is above any angle AngleValue returns for two distinct points, so any qualifying
            ' point replaces it. A point at the same position as the last hull point scores 3600
            ' and is never chosen.
            Dim best_angle As Double = 360
            Dim x1 As Double = result(result.Count - 1).X
            Dim y1 As Double = result(result.Count - 1).Y
            For Each pt As unEdPoint In points
                Dim test_angle As Double = AngleValue(x1, y1, pt.X, pt.Y)
                If (test_angle >= prev_angle AndAlso best_angle > test_angle) Then
                    best_angle = test_angle
                    best_pt = pt
                End If
            Next pt

            ' See if the first point has smaller angle.
            Dim first_angle As Double = AngleValue(x1, y1, result(0).X, result(0).Y)
            ' On the first pass the last hull point is the first point itself, so first_angle is
            ' 3600 and the loop never ends on that pass.
            If (first_angle >= prev_angle AndAlso best_angle >= first_angle) Then Exit Do
            ' Add the best point to the convex hull.
            result.Add(best_pt)
            points.Remove(best_pt)
            prev_angle = best_angle
        Loop

        ' Return the result.
        Return result

    End Function

    ''' <summary>
    ''' Keeps only points on or outside the box from GetMinMaxBox. A point strictly inside that box
    ''' lies inside the quadrilateral of the four extreme points, so it cannot be a hull vertex.
    ''' Example: for (0,0), (10,0), (0,10), (10,10), (5,5) the box spans 0 to 10 on both axes and
    ''' only (5,5) is dropped.
    ''' </summary>
    Private Function HullCull(ByVal points As List(Of unEdPoint)) As List(Of unEdPoint)

        ' Find an inscribed box of points.
        Dim inside_box As DoubleRect = GetMinMaxBox(points)

        ' Cull points outside of the box except for the box's corners.
        Dim result As New List(Of unEdPoint)
        For Each pt As unEdPoint In points
            If (pt.X <= inside_box.Left) OrElse _
                (pt.X >= inside_box.Right) OrElse _
                (pt.Y <= inside_box.Top) OrElse _
                (pt.Y >= inside_box.Bottom) Then result.Add(pt)
        Next pt

        Return result

    End Function

    ''' <summary>
    ''' Takes the larger X of ul and ll, the smaller X of ur and lr, the larger Y of ul and ur, and
    ''' the smaller Y of lr and ll, so the box lies inside the corners' quadrilateral. If a side
    ''' comes out inverted, width or height is negative. Every point then passes HullCull's test and
    ''' nothing is culled.
    ''' </summary>
    Private Function GetMinMaxBox(ByVal points As List(Of unEdPoint)) As DoubleRect

        ' Find the extreme corners.
        Dim ul As New unEdPoint
        Dim ur As New unEdPoint
        Dim ll As New unEdPoint
        Dim lr As New unEdPoint
        GetMinMaxCorners(points, ul, ur, ll, lr)

        Dim xmin As Double = ul.X
        Dim ymin As Double = ul.Y
        Dim xmax As Double = ur.X
        Dim ymax As Double = lr.Y

        If ymin < ur.Y Then ymin = ur.Y
        If xmax > lr.X Then xmax = lr.X
        If xmin < ll.X Then xmin = ll.X
        If ymax > ll.Y Then ymax = ll.Y

        ' "Return" the result.
        Return New DoubleRect(xmin, ymin, xmax - xmin, ymax - ymin)

    End Function

    ''' <summary>
    ''' Rectangle stored by its edges; as built by GetMinMaxBox, Top holds the smaller Y and Bottom
    ''' the larger.
    ''' </summary>
    Private Structure DoubleRect
        Public Left As Double
        Public Top As Double
        Public Right As Double
        Public Bottom As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Left = x
            Top = y
            Right = x + width
            Bottom = y + height
        End Sub
    End Structure

    ' Find the points nearest the upper left, upper right, lower left, and lower right corners.
    Private Sub GetMinMaxCorners(ByVal points As List(Of unEdPoint), ByRef ul As unEdPoint, ByRef ur As unEdPoint, ByRef ll As unEdPoint, ByRef lr As unEdPoint)

        ' ul gets the smallest X+Y, ur the largest X-Y, ll the largest Y-X and lr the largest X+Y.
        ' Comparisons are strict, so on ties the earliest point is kept. Starting from points(0)
        ' makes an empty list throw.
        ul = points(0)
        ur = ul
        ll = ul
        lr = ul

        For Each pt As unEdPoint In points
            If (-pt.X - pt.Y > -ul.X - ul.Y) Then ul = pt
            If (pt.X - pt.Y > ur.X - ur.Y) Then ur = pt
            If (-pt.X + pt.Y > -ll.X + ll.Y) Then ll = pt
            If (pt.X + pt.Y > lr.X + lr.Y) Then lr = pt
        Next pt

    End Sub

    ' Return the angle clockwise from the +X axis to the point.
    Private Function AngleValue(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        Dim ax As Double = Math.Abs(dx)
        Dim ay As Double = Math.Abs(dy)
        Dim t As Double
        ' dy/(|dx|+|dy|) rises with the true angle, so it orders directions like one without
        ' trigonometry. Results run from 0 up to below 360: (1,1) from the origin gives 45, (-1,1)
        ' gives 135 and (1,-1) gives 315. Identical points give 40*90 = 3600.
        If (ax + ay = 0) Then
            t = 40
        Else
            t = dy / (ax + ay)
        End If
        If (dx < 0) Then
            t = 2 - t
        ElseIf (dy < 0) Then
            t = 4 + t
        End If
        Return t * 90

    End Function

    ' Find the intersection points between the line segment (p_start, p_end) with ListOfTriangles.
    Public Sub GetLineIntersectionsWithTriangles(ByVal p_start As unEdPoint, ByVal p_end As unEdPoint, ByRef list_of_points As List(Of unEdPoint))

        ' Points are appended to whatever list_of_points already holds, so the caller must create
        ' it. They arrive in triangle order, not along the segment, and an edge shared by two
        ' triangles is tested once for each.
        If ListOfPoints IsNot Nothing AndAlso ListOfPoints.Count > 0 Then
            If ListOfTriangles IsNot Nothing AndAlso ListOfTriangles.Count > 0 Then
                For i = 0 To ListOfTriangles.Count - 1
                    ' Find any intersections with this triangle.
                    GetTriangleIntersections(i, p_start, p_end, list_of_points)
                Next
            End If
        End If

    End Sub

    ' Find the intersection points between the line segment
    '         (p_start, p_end) with triangle number i.
    Private Sub GetTriangleIntersections(ByVal index As Integer, ByVal p_start As unEdPoint, ByVal p_end As unEdPoint, ByRef list_of_points As List(Of unEdPoint))

        ' See if line (0, 1) intersects line (p_start, p_end).
        Dim line_point As New unEdPoint

        ' Edges are tested as vv0-vv1, vv0-vv2 and vv2-vv1. The crossing filled in by
        ' IntersectionOfTwoLines goes with the edge's end points to Interpolation_PointOnLine
        ' before it is added.
        If IntersectionOfTwoLines(ListOfPoints(ListOfTriangles(index).vv0), ListOfPoints(ListOfTriangles(index).vv1), p_start, p_end, line_point, True, True) Then
            ' Interpolate and add the positions.
            Interpolation_PointOnLine(ListOfPoints(ListOfTriangles(index).vv0), ListOfPoints(ListOfTriangles(index).vv1), line_point)
            ' this check is added because the interpolation can cause duplicates
            If Not list_of_points.Contains(line_point) Then list_of_points.Add(line_point)
        End If
        line_point = New unEdPoint

        If IntersectionOfTwoLines(ListOfPoints(ListOfTriangles(index).vv0), ListOfPoints(ListOfTriangles(index).vv2), p_start, p_end, line_point, True, True) Then
            ' Interpolate and add the positions.
            Interpolation_PointOnLine(ListOfPoints(ListOfTriangles(index).vv0), ListOfPoints(ListOfTriangles(index).vv2), line_point)
            ' this check is added because the interpolation can cause duplicates
            If Not list_of_points.Contains(line_point) Then list_of_points.Add(line_point)
        End If
        line_point = New unEdPoint

        If IntersectionOfTwoLines(ListOfPoints(ListOfTriangles(index).vv2), ListOfPoints(ListOfTriangles(index).vv1), p_start, p_end, line_point, True, True) Then
            ' Interpolate and add the positions.
            Interpolation_PointOnLine(ListOfPoints(ListOfTriangles(index).vv2), ListOfPoints(ListOfTriangles(index).vv1), line_point)
            ' this check is added because the interpolation can cause duplicates
            If Not list_of_points.Contains(line_point) Then list_of_points.Add(line_point)
        End If
      
    End Sub

#End Region

    ''' <summary>
    ''' Holds three indices into ListOfPoints rather than the points themselves; the parameterless
    ''' constructor leaves all three at 0.
    ''' </summary>
    Public Class cTriangle
        Public vv0 As Integer
        Public vv1 As Integer
        Public vv2 As Integer
        Public Sub New()
        End Sub
    End Class

End Module
