' Plane and polyline geometry helpers over lists of unEdPoint. They cover distances, lengths,
' slopes, bearings, point-in-polygon tests, snapping a point onto a polyline, splitting, area and
' centroid, and segment intersections. Most measures work in X/Y only; Z is either interpolated or
' checked separately. Many routines build on three primitives: PointToPointDistance, the signed
' PointToLineDistance and Inner_IntersectionOfTwoLines, so a change to their tolerances or sign
' conventions spreads to every caller. Most routines catch any exception, log it through
' GlobalWriteError with a tag naming the routine, and return whatever value they had reached, such
' as 0, False, Nothing or a partly filled point.
Imports sellaTia.TypeLib
Module sellaTiaObvebexMath

#Region "math procedures"

#Region "calculate length of polyline or distance between two points"

    ''' <summary>
    ''' Plain Euclidean distance in X/Y. When get_3d_distance is set and the Z difference exceeds
    ''' 0.001, the planar value is combined with dz, so (0,0,0) to (3,4,12) gives 5 in 2D and 13 in
    ''' 3D. Smaller Z differences are ignored and the 2D value is returned.
    ''' </summary>
    Friend Function PointToPointDistance(ByVal p1 As unEdPoint, ByVal p2 As unEdPoint, _
                                     Optional ByVal get_3d_distance As Boolean = False) As Double
        Dim Result As Double = 0
        Dim dwz As Double = 0
        Try

            Result = (p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2
            Result = Math.Sqrt(Result)
            If get_3d_distance Then
                dwz = Math.Abs(p1.Z - p2.Z)
                If dwz > 0.0D + 0.001 Then
                    Result = Result ^ 2 + dwz ^ 2
                    Result = Math.Sqrt(Result)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointToPointDistance", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Measures the whole polyline by delegating to the ranged overload with the first and last
    ''' index; a Nothing list throws inside, is logged and gives 0.
    ''' </summary>
    Friend Function LengthOfPolyline(ByVal ListOfPoints As List(Of unEdPoint)) As Double
        Dim Result As Double
        Try
            Result = LengthOfPolyline(ListOfPoints, 0, ListOfPoints.Count - 1)
            Return Result
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:LengthOfPolyline", ex, "")
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Sums planar segment lengths from start_index to end_index, both vertices included. A list
    ''' with fewer than two points, a start_index not below end_index, or either index out of range
    ''' gives 0 rather than an error. For (0,0),(3,0),(3,4) with 0 and 2 the result is 3 + 4 = 7. Z
    ''' is ignored because PointToPointDistance is called without the 3D flag.
    ''' </summary>
    Friend Function LengthOfPolyline(ByVal ListOfPoints As List(Of unEdPoint), ByVal start_index As Integer, ByVal end_index As Integer) As Double
        Dim Result As Double = 0
        Dim dxy As Double = 0
        Try
            If ListOfPoints.Count > 1 AndAlso start_index < end_index AndAlso start_index > -1 AndAlso end_index < ListOfPoints.Count Then
                For i As Integer = start_index To end_index - 1
                    dxy = PointToPointDistance(ListOfPoints(i), ListOfPoints(i + 1))
                    Result += dxy
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:LengthOfPolyline", ex, "")
        End Try
        Return Result
    End Function

#End Region

#Region "calculate slope"

    ''' <summary>
    ''' Returns the length-weighted mean grade of the polyline, positive when Z falls from the first
    ''' to the last vertex. Each segment adds Slope*Length, which equals its own Z drop, so the sum
    ''' telescopes to Z(first) - Z(last) divided by the planar length. From (0,0,10) via (3,4,8) to
    ''' (6,8,4) the result is (10 - 4) / 10 = 0.6.
    ''' </summary>
    Friend Function SlopeOfPolyline(ByVal ListOfPoints As List(Of unEdPoint)) As Double
        Dim Result As Double = 0
        Try
            If ListOfPoints.Count > 1 Then
                Dim n As Integer = ListOfPoints.Count - 1
                ' Both arrays hold one slot more than there are segments; the last slot stays 0,
                ' so Length.Sum still equals the total planar length.
                Dim Length(n) As Double
                Dim Slope(n) As Double
                For i As Integer = 0 To n - 1
                    Length(i) = PointToPointDistance(ListOfPoints(i), ListOfPoints(i + 1))
                    ' A zero-length segment (repeated X/Y) contributes neither slope nor length,
                    ' which avoids a division by zero.
                    If Length(i) <> 0 Then
                        Slope(i) = (ListOfPoints(i).Z - ListOfPoints(i + 1).Z) / Length(i)
                    Else
                        Slope(i) = 0
                    End If
                    Result = Result + Slope(i) * Length(i)
                Next
                ' If all vertices share the same X/Y the total length is 0 and the slope is
                ' reported as 0.
                If Length.Sum <> 0 Then
                    Result = Result / Length.Sum
                Else
                    Result = 0
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:SlopeOfPolyline", ex, "")
        End Try
        Return Result
    End Function

#End Region

#Region "calculate angle"
    ''' <summary>
    ''' Uses the law of cosines on the three planar side lengths to get the unoriented angle at pb
    ''' in degrees, between 0 and 180, rounded to one decimal. For pa (1,0), pb (0,0), pc (0,1), ab
    ''' = bc = 1 and ac = √2, so the cosine is 0 and the result is 90.0. Left and right turns give
    ''' the same value; the oriented variant tells them apart.
    ''' </summary>
    Friend Function GetAngleBetweenThreePoints(ByVal pa As unEdPoint, ByVal pb As unEdPoint, _
                                               ByVal pc As unEdPoint) As Double
        Dim Result As Double = 0
        Try
            Dim ab As Double = Math.Sqrt((pa.X - pb.X) ^ 2 + (pa.Y - pb.Y) ^ 2)
            Dim bc As Double = Math.Sqrt((pc.X - pb.X) ^ 2 + (pc.Y - pb.Y) ^ 2)
            Dim ac As Double = Math.Sqrt((pa.X - pc.X) ^ 2 + (pa.Y - pc.Y) ^ 2)
            Result = (ab ^ 2 + bc ^ 2 - ac ^ 2) / (2 * ab * bc)
            Result = Math.Acos(Result) * 180.0D / Math.PI
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:GetAngleBetweenThreePoints", ex, "")
        End Try
        Return Math.Round(Result, 1)
    End Function

    ''' <summary>
    ''' Gives the angle at pb turning from ab to bc, in degrees within 0..360, from the two segment
    ''' bearings returned by Inner_AngleOfLine_Smernice. A straight continuation yields 180: pa
    ''' (0,0), pb (1,0), pc (2,0) gives 180 - 0 + 0. Turning left to pc (1,1) gives 180 - 0 + 90 =
    ''' 270, and turning right to (1,-1) gives 180 + 270 = 450, which is folded to 90.
    ''' </summary>
    Friend Function GetAngleBetweenThreePoints_Oriented(ByVal pa As unEdPoint,
                                                        ByVal pb As unEdPoint, _
                                                        ByVal pc As unEdPoint) As Double
        Dim Result As Double = 0
        Try
            'get angle between ab and o-x
            Dim ang_ab As Double = Inner_AngleOfLine_Smernice(pa.X, pa.Y, pb.X, pb.Y)
            'get angle between bc and o-x
            Dim ang_bc As Double = Inner_AngleOfLine_Smernice(pb.X, pb.Y, pc.X, pc.Y)

            'get angle between ab and bc
            Result = (180 - ang_ab) + ang_bc

            ' Bearings lie in 0..360, so the raw sum lies between -180 and 540, and these steps
            ' fold it back into 0..360.
            If Result < 0 Then Result += 360
            If Result < 0 Then Result += 360
            If Result > 360 Then Result -= 360
            If Result > 360 Then Result -= 360


        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:GetAngleBetweenThreePoints_Oriented", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Converts a segment into a bearing in degrees, counterclockwise from the positive X axis, in
    ''' 0..360. It relies on the codes of Inner_SmernicePrimky, where slope 0 marks a vertical
    ''' segment and NaN a horizontal one. Otherwise the arctangent of the absolute slope is placed
    ''' in the quadrant given by the direction of travel, so (0,0) to (-1,1) gives 180 - 45 = 135.
    ''' </summary>
    Private Function Inner_AngleOfLine_Smernice(ByVal x1 As Double, ByVal y1 As Double, _
                                       ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim Result As Double = 0
        Try
            Dim sm As Double = Inner_SmernicePrimky(x1, y1, x2, y2)
            If sm = 0 Then
                ' Vertical segment: upward is 90 and downward is 270; a zero-length segment also
                ' lands here and gets 270.
                If y1 < y2 Then Result = 90.0D Else Result = 270.0D
            ElseIf Double.IsNaN(sm) Then
                ' Horizontal segment: rightward is 0 and leftward is 180.
                If x1 < x2 Then Result = 0.0D Else Result = 180.0D
            Else
                Dim sm_dg As Double = Math.Abs(Math.Atan(sm)) * 180.0D / Math.PI
                If x1 < x2 Then
                    If y1 < y2 Then
                        Result = sm_dg
                    Else
                        Result = 360.0D - sm_dg
                    End If
                Else
                    If y1 < y2 Then
                        Result = 180.0D - sm_dg
                    Else
                        Result = 180.0D + sm_dg
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:Inner_AngleOfLine_Smernice", ex, "")
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Returns the slope dy/dx, but with reversed special values: 0 when the segment is vertical
    ''' (dx = 0) and NaN when it is horizontal (dy = 0). Inner_AngleOfLine_Smernice tests exactly
    ''' these two values to pick the axis-aligned cases, so the codes cannot be changed without
    ''' changing it too.
    ''' </summary>
    Friend Function Inner_SmernicePrimky(ByVal x1 As Double, ByVal y1 As Double,
                                         ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim Result As Double = 0
        If (x2 - x1) <> 0 Then
            If (y2 - y1) <> 0 Then
                Result = (y2 - y1) / (x2 - x1)
            Else
                Result = Double.NaN
            End If
        Else
            Result = 0
        End If
        Return Result
    End Function
    ''' <summary>
    ''' For (0,1) and (2,5) the slope is 2 and the intercept is (2*1 - 0*5)/2 = 1. A vertical line
    ''' has no intercept, and 0 is returned.
    ''' </summary>
    Friend Function Inner_PosunPrimky(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double,
                                      ByVal y2 As Double) As Double
        'returns b
        'for line with equation y = ax + b
        Dim Result As Double = 0
        If (x2 - x1) <> 0 Then
            Result = (x2 * y1 - x1 * y2) / (x2 - x1)
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Bearing of the segment from AB(StartIndex) to AB(StartIndex + 1), taken from
    ''' Inner_AngleOfLine_Smernice. If StartIndex is not below the list count the result is 0.
    ''' </summary>
    Private Function AngleOfLine(ByVal AB As List(Of unEdPoint), ByVal StartIndex As Integer) As Double
        Dim Result As Double = 0
        Try
            If StartIndex < AB.Count Then
                Result = Inner_AngleOfLine_Smernice(AB(StartIndex).X, AB(StartIndex).Y, _
                                           AB(StartIndex + 1).X, AB(StartIndex + 1).Y)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:AngleOfLine", ex, "")
        End Try
        Return Result
    End Function
#End Region

#Region "point to polygon/polyline"

    ''' <summary>
    ''' Even-odd ray casting: a horizontal ray to the right of pt is tested against each edge, and
    ''' every crossing flips Result. It needs non-null inputs and at least three vertices, otherwise
    ''' it returns False. Points exactly on an edge may come out either way, so when the ray test
    ''' says outside, including_borders adds a tolerance check through IsPointOnPolyline.
    ''' </summary>
    Friend Function PointInPolygon(ByVal pol As List(Of unEdPoint),
                                   ByVal pt As unEdPoint,
                                   Optional ByVal including_borders As Boolean = False) As Boolean
        Dim Result As Boolean = False
        Try
            If pt IsNot Nothing AndAlso pol IsNot Nothing AndAlso pol.Count > 2 Then
                Dim np As Integer = pol.Count
                ' A repeated closing vertex is dropped from the edge count, so open and explicitly
                ' closed rings are handled the same way.
                If pol(0).X = pol(pol.Count - 1).X AndAlso pol(0).Y = pol(pol.Count - 1).Y Then
                    np = pol.Count - 1
                End If

                'convert polygon to line segments
                Dim i As Integer = 0
                ' j trails i by one and starts at the last kept vertex, so the first edge tested
                ' is the closing edge (np-1, 0).
                Dim j As Integer = np - 1

                For i = 0 To np - 1
                    ' Horizontal edges never cross a horizontal ray and would divide by zero
                    ' below, so they are skipped.
                    If pol(j).Y - pol(i).Y <> 0.0D Then
                        ' The half-open Y test counts a vertex shared by two edges only once when
                        ' the ray passes through it, which keeps the parity right.
                        If ((pol(i).Y <= pt.Y And pt.Y < pol(j).Y) Or (pol(j).Y <= pt.Y And pt.Y < pol(i).Y)) Then
                            ' This is the X of the edge at height pt.Y, by linear interpolation;
                            ' only crossings to the right of pt count. For edge (0,0)-(0,10) and
                            ' pt (-1,5) the crossing X is 0, which lies right of -1, so Result
                            ' flips.
                            If pt.X < (pol(j).X - pol(i).X) * (pt.Y - pol(i).Y) / (pol(j).Y - pol(i).Y) + pol(i).X Then
                                Result = Not Result
                            End If
                        End If
                    End If
                    j = i
                Next
                If Not Result AndAlso including_borders Then
                    Result = IsPointOnPolyline(pol, pt)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointInPolygon", ex, "")
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Tests whether pt lies within 0.01 of any segment of pol. PointToLineDistance returns a
    ''' negative distance to the nearer end when the foot falls outside a segment, so the window
    ''' from -0.01 to 0.01 also accepts points close to a vertex. When the first and last vertices
    ''' are more than 0.01 apart, the closing edge from last back to first is tested too, so the
    ''' list is treated as a ring.
    ''' </summary>
    Friend Function IsPointOnPolyline(ByVal pol As List(Of unEdPoint), ByVal pt As unEdPoint) As Boolean
        Dim Result As Boolean = False
        Try
            Dim i As Integer = pol.Count - 1
            Dim dmin As Double = -0.01 'zaokruhlovaci chyba
            Dim dmax As Double = 0.01
            Dim d As Double = PointToPointDistance(pol(0), pol(i))
            Dim b As Boolean = False
            ' b records whether the ring is already closed by a repeated end vertex; in that case
            ' there is no separate closing edge to test.
            If dmin <= d AndAlso d <= dmax Then b = True
            Dim cp As New unEdPoint
            For i = 0 To pol.Count - 2
                d = PointToLineDistance(pol(i), pol(i + 1), pt, cp)
                If dmin <= d AndAlso d <= dmax Then
                    Result = True
                    Exit For
                End If
            Next
            If Not Result AndAlso Not b Then
                i = pol.Count - 1
                d = PointToLineDistance(pol(0), pol(i), pt, cp)
                If dmin <= d AndAlso d <= dmax Then
                    Result = True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:IsPointOnPolyline", ex, "")
        End Try
        Return Result
    End Function

#End Region

#Region "polyline to polyline, polyline to point"


#Region "centroid of polyline"

    ''' <summary>
    ''' Two points give the midpoint in X, Y and Z. More points give the point halfway along the
    ''' planar length, through PointOnPolylineFromDistance at 50 percent; that is a point on the
    ''' line, not an area centroid, and that call can return Nothing. With zero or one point a new
    ''' unEdPoint is returned untouched.
    ''' </summary>
    Friend Function GetCentroidOfPolyline(ByVal sVertexes As List(Of unEdPoint)) As unEdPoint
        Dim Result As New unEdPoint
        Try
            If sVertexes.Count = 2 Then
                Result.X = (sVertexes(0).X + sVertexes(1).X) / 2.0D
                Result.Y = (sVertexes(0).Y + sVertexes(1).Y) / 2.0D
                Result.Z = (sVertexes(0).Z + sVertexes(1).Z) / 2.0D
            ElseIf sVertexes.Count > 2 Then
                Dim index As Integer = 0
                Result = PointOnPolylineFromDistance(sVertexes, 50, index)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:GetCentroidOfPolyline", ex, "")
        End Try
        Return Result
    End Function
#End Region

#Region "point on polyline in distance"

    ''' <summary>
    ''' Walks the segments, accumulating planar length until the target is passed. It then steps
    ''' back to the start of that segment and moves the remainder along the segment's bearing using
    ''' cos and sin. With IsAddressLengthPercentage, AddressLength is a percentage of the total
    ''' length. Only X and Y of the result are set. A target at or beyond the total length returns
    ''' the list's own last vertex object, not a copy, and leaves from_vertex_index unchanged; an
    ''' empty list returns Nothing.
    ''' </summary>
    Friend Function PointOnPolylineFromDistance_old(ByVal sVertexes As List(Of unEdPoint),
                                                    ByVal AddressLength As Double,
                                                    ByRef from_vertex_index As Integer,
                                                    Optional ByVal IsAddressLengthPercentage As Boolean = True) As unEdPoint

        Dim Result As unEdPoint = Nothing
        Try
            If sVertexes.Count > 0 Then
                Result = New unEdPoint
                Dim len As Double = LengthOfPolyline(sVertexes)
                Dim length As Double = AddressLength
                If IsAddressLengthPercentage Then length = len * (AddressLength / 100.0D)

                If len > length Then
                    Dim ol As Double = 0
                    Dim dxy As Double = 0
                    For i As Integer = 0 To sVertexes.Count - 2
                        dxy = PointToPointDistance(sVertexes.Item(i), sVertexes.Item(i + 1))
                        ol = ol + dxy
                        If ol >= length Then
                            from_vertex_index = i
                            Dim angle As Double = AngleOfLine(sVertexes, i)

                            If angle >= 360 Then angle -= 360

                            angle = angle * Math.PI / 180
                            ' ol is rewound to the length before segment i, so length becomes the
                            ' distance still to go from vertex i.
                            ol = ol - dxy
                            length = length - ol
                            Result.X = sVertexes.Item(i).X + length * Math.Cos(angle)
                            Result.Y = sVertexes.Item(i).Y + length * Math.Sin(angle)
                            Exit For
                        End If
                    Next
                Else
                    Result = sVertexes.Item(sVertexes.Count - 1)
                End If

            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointOnPolylineFromDistance", ex, "")
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Returns a new point at the given planar distance from the first vertex, with Z interpolated,
    ''' and sets segment_index to the segment holding it. For (0,0),(3,0),(3,4) at 50 percent the
    ''' target is 3.5; segment 0 is only 3 long, so 0.5 remains, and segment 1 gives (3,0.5) with
    ''' segment_index 1. A negative distance, an empty or zero-length list, or a target beyond the
    ''' end gives Nothing with segment_index 0.
    ''' </summary>
    Friend Function PointOnPolylineFromDistance(ByVal list_of_points As List(Of unEdPoint),
                                                ByVal distance As Double, ByRef segment_index As Integer,
                                                Optional ByVal IsDistanceRelativeAddressInPercents As Boolean = True) As unEdPoint

        Try
            If list_of_points.Count > 0 AndAlso distance >= 0 Then
                ' Distance 0 is answered before any length is computed, so it also works for a
                ' single-point list.
                If distance = 0 Then
                    segment_index = 0
                    Return New unEdPoint(list_of_points(0).X, list_of_points(0).Y, list_of_points(0).Z)
                End If
                Dim line_length As Double = LengthOfPolyline(list_of_points)
                If IsDistanceRelativeAddressInPercents Then distance *= (line_length / 100.0D)
                If line_length > 0 AndAlso line_length >= distance Then
                    Dim last_index As Integer = list_of_points.Count - 1
                    ' A target within 0.01 of the end snaps to a copy of the last vertex and
                    ' reports the last segment, so rounding in the percentage conversion cannot
                    ' run past the loop and return Nothing.
                    If line_length - distance < 0.01 Then
                        segment_index = last_index - 1
                        Return New unEdPoint(list_of_points(last_index).X, list_of_points(last_index).Y, list_of_points(last_index).Z)
                    End If
                    last_index -= 1
                    Dim rest_distance As Double = distance
                    Dim pt As unEdPoint = Nothing
                    Dim dd As Double = 0
                    For i As Integer = 0 To last_index
                        ' PointOnLineSegmentByDistance returns Nothing when the remaining distance
                        ' exceeds this segment; the segment length is then subtracted and the walk
                        ' continues.
                        pt = PointOnLineSegmentByDistance(list_of_points(i), list_of_points(i + 1), rest_distance)
                        If pt Is Nothing Then
                            dd = PointToPointDistance(list_of_points(i), list_of_points(i + 1))
                            rest_distance -= dd
                        Else
                            segment_index = i
                            Return pt
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointOnPolylineFromDistance", ex, "")
        End Try
        segment_index = 0
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves distance along the segment from start_point in the planar direction, and scales Z by
    ''' the same fraction of the planar length. For (0,0,10) to (3,4,20) at distance 2.5 the
    ''' fraction is 0.5, giving (1.5,2,15). A zero-length segment, a negative distance or a distance
    ''' longer than the segment gives Nothing, which PointOnPolylineFromDistance uses to move on.
    ''' </summary>
    Private Function PointOnLineSegmentByDistance(ByVal start_point As unEdPoint,
                                          ByVal end_point As unEdPoint,
                                          ByVal distance As Double) As unEdPoint
        Try
            Dim line_length As Double = PointToPointDistance(start_point, end_point)
            If line_length > 0 AndAlso distance >= 0 AndAlso line_length >= distance Then
                ' The exact ends are returned as copies without arithmetic, so no rounding creeps
                ' into them.
                If distance = 0 Then Return New unEdPoint(start_point.X, start_point.Y, start_point.Z)
                If distance = line_length Then Return New unEdPoint(end_point.X, end_point.Y, end_point.Z)
                'so line must be divided into two parts
                Dim dx As Double = end_point.X - start_point.X
                Dim dy As Double = end_point.Y - start_point.Y
                Dim dz As Double = end_point.Z - start_point.Z
                Dim cos As Double = dx / line_length
                Dim sin As Double = dy / line_length
                Dim sin_z As Double = dz / line_length
                Dim new_x As Double = start_point.X + cos * distance
                Dim new_y As Double = start_point.Y + sin * distance
                Dim new_z As Double = start_point.Z + sin_z * distance
                Return New unEdPoint(new_x, new_y, new_z)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointOnLineSegmentByDistance", ex, "")
        End Try
        Return Nothing
    End Function
#End Region

#Region "point to polyline"

#Region "divide list of proints into two"
    ''' <summary>
    ''' Snaps sVertex onto the nearest segment of sVertexesToDivide and splits the vertices there.
    ''' V0 gets vertices 0..index followed by the snapped point, and V1 gets the snapped point
    ''' followed by the rest. With four vertices and nearest segment 1, V0 is v0, v1, S and V1 is S,
    ''' v2, v3. Only X and Y of sVertex are changed in place. V0 and V1 receive new lists when a
    ''' segment is found and are cleared otherwise.
    ''' </summary>
    Friend Sub DivideListOfVertexesIntoTwo(ByVal sVertexesToDivide As List(Of unEdPoint), _
                                           ByRef sVertex As unEdPoint, _
                                           ByRef V0 As List(Of unEdPoint), _
                                           ByRef V1 As List(Of unEdPoint))
        Try
            Dim min As Double = -1
            Dim d As Double = 0
            Dim n As Integer = sVertexesToDivide.Count
            If n > 0 Then
                n = n - 1
                ' Coordinates are scaled by 100 and rounded to Integer so the integer
                ' PointToLineDistance overload can be used, and the snapped point therefore comes
                ' back on a 0.01 grid. A scaled coordinate that does not fit in an Integer makes
                ' CInt throw; the exception is logged and the outputs are left untouched.
                Dim AB(n) As Drawing.Point
                For i As Integer = 0 To n
                    AB(i).X = CInt(100 * sVertexesToDivide.Item(i).X)
                    AB(i).Y = CInt(100 * sVertexesToDivide.Item(i).Y)
                Next
                Dim P As Drawing.Point
                P.X = CInt(100 * sVertex.X)
                P.Y = CInt(100 * sVertex.Y)
                Dim cp As Drawing.Point
                Dim cp_min As Drawing.Point
                ' n now indexes the start of the last segment, one less than the last vertex.
                n = n - 1
                Dim index As Integer = -1 'V tejto veci vratim index do AB pola kde sa nachadza bod V
                For i As Integer = 0 To n
                    d = PointToLineDistance(AB, i, P, cp)
                    ' The first segment always seeds the minimum, and later ones replace it only
                    ' when strictly closer, so on a tie the earlier segment wins.
                    If i = 0 OrElse min > d Then
                        min = d
                        cp_min = cp
                        index = i
                    End If
                Next
                If index > -1 Then
                    sVertex.X = cp_min.X / 100.0D
                    sVertex.Y = cp_min.Y / 100.0D
                    ' V0_ has index + 2 slots and V1_ has Count - index slots, each with one extra
                    ' slot for the shared snapped point.
                    Dim V0_ As unEdPoint() = New unEdPoint(index + 1) {}
                    Dim V1_ As unEdPoint() = New unEdPoint(sVertexesToDivide.Count - index - 1) {}
                    Dim i0 As Integer = 0
                    ' i1 starts at 1 because slot 0 of V1_ already holds the snapped point.
                    Dim i1 As Integer = 1
                    V0_(index + 1) = New unEdPoint(sVertex)
                    V1_(0) = New unEdPoint(sVertex)
                    For i As Integer = 0 To sVertexesToDivide.Count - 1
                        If i <= index Then
                            V0_(i0) = New unEdPoint(sVertexesToDivide.Item(i))
                            i0 = i0 + 1
                        Else
                            V1_(i1) = New unEdPoint(sVertexesToDivide.Item(i))
                            i1 = i1 + 1
                        End If
                    Next
                    V0 = V0_.ToList
                    V1 = V1_.ToList
                Else
                    V0.Clear()
                    V1.Clear()
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:DivideListOfVertexesIntoTwo", ex, "")
        End Try
    End Sub

#End Region

#Region "IFeature, GraphicObject, SetValueOfGraphicObjectVertexes"
    ''' <summary>
    ''' Replaces the vertex list of the feature's graphic object and optionally refreshes its
    ''' extents through ExtendsRefresh. It then assigns the object back to f.GraphicObject so that
    ''' property's setter runs. The list v is assigned as passed.
    ''' </summary>
    Friend Sub SetValueOfGraphicObjectVertexes(ByVal v As List(Of unEdPoint), ByRef f As IFeature, _
                                               Optional ByVal refresh_extend As Boolean = False)
        Try
            Dim go As IGraphicObject = f.GraphicObject
            go.Vertexes = v
            If refresh_extend Then
                go.ExtendsRefresh()
            End If
            f.GraphicObject = go
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:SetValueOfGraphicObjectVertexes", ex, "")
        End Try
    End Sub
#End Region


#Region "point to polyline distance and point on polyline"

    ''' <summary>
    ''' Finds the nearest segment by absolute PointToLineDistance and returns that distance. The
    ''' foot point goes into PointOn, copied into it or into a new point when PointOn is Nothing.
    ''' AddressLength is the planar length from the first vertex to PointOn, optionally as a
    ''' percentage of the total. For (0,0),(10,0),(10,10) and PointFrom (12,5), segment 0 is nearest
    ''' at its end, 5.39 away, while segment 1 has its foot at (10,5), 2 away. The result is 2, with
    ''' AddressLength 10 + 5 = 15, or 75 percent. Fewer than two vertices return -1 and leave the
    ''' ByRef outputs alone.
    ''' </summary>
    Friend Function PointToPolylineDistance(ByVal sVertexes As List(Of unEdPoint), _
                                            ByVal PointFrom As unEdPoint,
                                            ByRef PointOn As unEdPoint, ByRef AddressLength As Double, _
                                            Optional ByVal IsAddressLengthPercentage As Boolean = True) As Double
        Dim Result As Double = -1
        Dim n As Integer = sVertexes.Count
        If n > 0 Then
            Dim cp As New unEdPoint
            Dim cp_ab_min As New unEdPoint
            Dim d As Double = 0
            n = n - 2
            Dim index As Integer = -1
            For i As Integer = 0 To n
                ' Math.Abs is needed because the segment distance is negative when the foot is
                ' clamped to an end; without it a distant endpoint would always look nearest.
                d = Math.Abs(PointToLineDistance(sVertexes, i, PointFrom, cp))
                If i = 0 OrElse Result > d Then
                    Result = d
                    cp_ab_min.Copy(cp)
                    index = i
                End If
            Next
            If index > -1 Then
                If PointOn Is Nothing Then
                    PointOn = New unEdPoint(cp_ab_min)
                Else
                    PointOn.Copy(cp_ab_min)
                End If
                d = 0
                ' Adds the full lengths of the segments before the nearest one; index is restored
                ' afterwards so it again names the segment that holds PointOn.
                If index > 0 Then
                    index = index - 1
                    For i As Integer = 0 To index
                        d = d + PointToPointDistance(sVertexes(i), sVertexes(i + 1))
                    Next
                    index = index + 1
                End If
                AddressLength = d + PointToPointDistance(sVertexes.Item(index), PointOn)
                If IsAddressLengthPercentage Then AddressLength = 100.0D * (AddressLength / LengthOfPolyline(sVertexes))
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Shortcut for the segment from AB(start_index) to AB(start_index + 1); start_index must leave
    ''' room for the next vertex.
    ''' </summary>
    Friend Function PointToLineDistance(ByVal AB As List(Of unEdPoint), ByVal start_index As Integer, _
                                        ByVal PP As unEdPoint, ByRef cp As unEdPoint) As Double
        Return PointToLineDistance(AB(start_index), AB(start_index + 1), PP, cp)
    End Function

    ''' <summary>
    ''' Projects PP onto the segment with the parameter r = ((PP - start)·(end - start)) / |end -
    ''' start|², which is 0 at start and 1 at end. Inside 0..1 the foot point goes to cp and the
    ''' positive perpendicular distance is returned. Outside that range cp becomes the nearer end
    ''' and the distance to it is returned negated, so callers can tell a clamped result by its
    ''' sign. Only X and Y of cp are set, and an exception gives -1000.
    ''' </summary>
    Friend Function PointToLineDistance(ByVal start_point As unEdPoint,
                                        ByVal end_point As unEdPoint,
                                        ByVal PP As unEdPoint, ByRef cp As unEdPoint) As Double
        Dim dResult As Double = -1000.0D
        Try
            Dim dEpsilon As Double = 0.01 '1cm
            Dim r_numerator As Double
            Dim r_d, d12 As Double
            Dim s As Double

            ' A point within 0.01 of either end counts as lying on the segment: cp takes PP's own
            ' X and Y and the small positive distance is returned. The distance to the end is
            ' taken only when PP is not already near the start.
            r_d = PointToPointDistance(start_point, PP)
            If r_d > dEpsilon Then r_d = PointToPointDistance(end_point, PP)
            If r_d < dEpsilon Then
                cp.X = PP.X
                cp.Y = PP.Y
                Return r_d
            End If

            d12 = PointToPointDistance(start_point, end_point)
            ' A segment shorter than 0.01 has no usable direction, so the point is measured to the
            ' start instead, negated like any clamped result.
            If d12 < dEpsilon Then
                'vrchol (start_x,start_y) a (end_x,end_y) sa nachadzaju v tej istej polohe (v rozmedzi dEpsilon) neda sa vypocitat vzdialenost, kedze len o parametrami start_x ,start_y a end_x, end_y
                dResult = -1.0D * PointToPointDistance(start_point, PP)
                cp.X = start_point.X
                cp.Y = start_point.Y
                Return dResult
            End If

            'vrchol (start_x,start_y) a (end_x,end_y) sa nachadzaju v iiných polohách

            'naprv urcime vzdialenost v pomere vrcholov
            r_numerator = (PP.X - start_point.X) * (end_point.X - start_point.X) + (PP.Y - start_point.Y) * (end_point.Y - start_point.Y)

            ' For start (0,0), end (10,0) and PP (4,3), r = 40/100 = 0.4, so cp is (4,0) and the
            ' distance is 3. PP (12,3) gives r = 1.2, so cp becomes the end and the result is -√13
            ' ≈ -3.61.
            r_d = r_numerator / Math.Pow(d12, 2)

            'bod ma polohu spravu ab (vrchol (start_x,start_y) a (end_x,end_y)) za vrcholom (start_x,start_y) - ak r_d z 
            'intervalu <0,1> lezi bod v smere od vrcholu (start_x,start_y) k vrcholu (end_x,end_y) dovnutra usecky
            If 0 <= r_d And r_d <= 1 Then
                cp.X = start_point.X + r_d * (end_point.X - start_point.X)
                cp.Y = start_point.Y + r_d * (end_point.Y - start_point.Y)
                dResult = PointToPointDistance(cp, PP)
            Else
                'zvysne moznosti
                s = PointToPointDistance(end_point, PP)

                r_d = PointToPointDistance(start_point, PP)
                'mali by sa ovplyvnit aj znamienka
                If s > r_d Then
                    dResult = -1.0D * r_d
                    cp.X = start_point.X
                    cp.Y = start_point.Y
                Else
                    dResult = -1.0D * s
                    cp.X = end_point.X
                    cp.Y = end_point.Y
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointToLineDistance:sellaTiaPoint", ex, "")
        End Try
        Return dResult
    End Function

    ''' <summary>
    ''' Integer overload for coordinates scaled by 100. Unlike the sellaTiaPoint overload the result
    ''' is never negative, and cp holds whole units, so the foot point is rounded.
    ''' </summary>
    Friend Function PointToLineDistance(ByVal AB() As Drawing.Point, ByVal start_index As Integer, _
                                        ByVal PP As Drawing.Point, ByRef cp As Drawing.Point) As Double
        ' x1 stays at -1000 unless an axis-aligned or clamped case computes a distance; at the end
        ' this marker chooses between x1 and the perpendicular distance x.
        Dim x1 As Double = -1000
        Dim x As Double
        Try
            Dim y As Integer, y_start As Integer, y_end As Integer, y_pp As Integer, ymax As Integer
            Dim m As Double, nm As Double, c As Double, nc As Double, sinuhla As Double, _
                                                        cosuhla As Double
            Dim sx As Integer, sy As Integer

            Dim b As Boolean = False
            ' Vertical segment: the foot keeps the segment's X and PP's Y. Y is then clamped to
            ' the nearer end when PP lies beyond both ends.
            If AB(start_index + 1).X = AB(start_index).X Then
                cp.X = AB(start_index).X
                cp.Y = PP.Y

                If (PP.Y > AB(start_index).Y And PP.Y > AB(start_index + 1).Y) Or _
                        (PP.Y < AB(start_index).Y And PP.Y < AB(start_index + 1).Y) Then
                    'winch vrchol
                    If Math.Abs(cp.Y - AB(start_index).Y) < Math.Abs(cp.Y - AB(start_index + 1).Y) Then
                        cp.Y = AB(start_index).Y
                    Else
                        cp.Y = AB(start_index + 1).Y
                    End If
                End If
                b = True
            End If

            ' Horizontal segment, handled the same way on X. A segment whose ends coincide passes
            ' both tests, and the cp from this block is the one kept.
            If AB(start_index + 1).Y = AB(start_index).Y Then
                cp.X = PP.X
                If (PP.X > AB(start_index).X And PP.X > AB(start_index + 1).X) Or _
                        (PP.X < AB(start_index).X And PP.X < AB(start_index + 1).X) Then
                    'winch vrchol
                    If Math.Abs(cp.X - AB(start_index).X) < Math.Abs(cp.X - AB(start_index + 1).X) Then
                        cp.X = AB(start_index).X
                    Else
                        cp.X = AB(start_index + 1).X
                    End If
                End If
                cp.Y = AB(start_index).Y
                b = True

            End If

            If b Then
                x1 = (Math.Abs(PP.X - cp.X) * Math.Abs(PP.X - cp.X)) + (Math.Abs(PP.Y - cp.Y) * Math.Abs(PP.Y - cp.Y))
                x1 = Math.Sqrt(x1)
                Return x1
            End If

            ' ymax is the largest Y among PP and the two ends. Subtracting from it flips the Y
            ' axis so all three Y values are non-negative, and the line is written as y = m·x - c
            ' in the flipped frame.
            y_pp = PP.Y
            y_start = AB(start_index).Y

            If y_start > y_pp Then
                y_pp = y_start
            End If
            y_end = AB(start_index + 1).Y

            If y_end > y_pp Then
                y_pp = y_end
            End If

            ymax = y_pp
            y = 0 - (PP.Y - ymax)
            y_start = 0 - (AB(start_index).Y - ymax)
            y_end = 0 - (AB(start_index + 1).Y - ymax)
            m = (y_end - y_start) / (AB(start_index + 1).X - AB(start_index).X)
            nm = -m

            c = m * AB(start_index).X - y_start
            ' nc is PP's flipped Y minus the line's Y at PP.X, and x = |nc| / √(m² + 1) is the
            ' perpendicular distance. The foot point is PP moved by x along the normal, split by
            ' the angle atan|m| into X and Y parts whose signs follow the signs of m and nc.
            nc = nm * PP.X + y + c

            x = Math.Abs(nc) / Math.Sqrt(nm * nm + 1)

            sinuhla = Math.Sin(Math.Atan(Math.Abs(m))) * Math.Abs(x)
            cosuhla = Math.Cos(Math.Atan(Math.Abs(m))) * Math.Abs(x)

            ' Take segment (0,0)-(100,100) and PP (100,0): ymax is 100, the flipped Ys are 100,
            ' 100 and 0, m = -1, c = -100, nc = 100 and x = 70.71. atan 1 splits x into 50 and 50,
            ' and with m < 0 and nc > 0 cp becomes (50,50) in the original frame, at distance
            ' 70.71.
            If m > 0 Then
                If nc > 0 Then
                    cp.X = PP.X + sinuhla
                    cp.Y = PP.Y + cosuhla
                Else
                    cp.X = PP.X - sinuhla
                    cp.Y = PP.Y - cosuhla
                End If

            Else
                If nc > 0 Then
                    cp.X = PP.X - sinuhla
                    cp.Y = PP.Y + cosuhla
                Else
                    cp.X = PP.X + sinuhla
                    cp.Y = PP.Y - cosuhla
                End If

            End If

            ' The foot point is clamped separately in X and in Y to the segment's range, each time
            ' to the nearer end coordinate; only if clamping moved it is the distance recomputed
            ' to the clamped point.
            sx = cp.X
            sy = cp.Y

            If (cp.X > AB(start_index).X And cp.X > AB(start_index + 1).X) Or _
                    (cp.X < AB(start_index).X And cp.X < AB(start_index + 1).X) Then
                'winch vrchol

                If Math.Abs(cp.X - AB(start_index).X) < Math.Abs(cp.X - AB(start_index + 1).X) Then
                    sx = AB(start_index).X
                Else
                    sx = AB(start_index + 1).X
                End If

            End If
            If (cp.Y > AB(start_index).Y And cp.Y > AB(start_index + 1).Y) Or _
                    (cp.Y < AB(start_index).Y And cp.Y < AB(start_index + 1).Y) Then
                'winch vrchol

                If Math.Abs(cp.Y - AB(start_index).Y) < Math.Abs(cp.Y - AB(start_index + 1).Y) Then
                    sy = AB(start_index).Y
                Else
                    sy = AB(start_index + 1).Y
                End If

            End If
            If sx <> cp.X Or sy <> cp.Y Then
                cp.X = sx
                cp.Y = sy
                x1 = (Math.Abs(PP.X - cp.X) * Math.Abs(PP.X - cp.X)) + (Math.Abs(PP.Y - cp.Y) * Math.Abs(PP.Y - cp.Y))
                x1 = Math.Sqrt(x1)
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PointToLineDistance:Point", ex, "")
        End Try
        If x1 = -1000 Then Return x Else Return x1
    End Function
#End Region

#End Region

#End Region

#Region "area and centroid of polygon"

#Region "area of polygon"
    ''' <summary>
    ''' Signed area from a fan of triangles on vertex 0, each adding twice its signed area through
    ''' Area2. It is positive for counterclockwise order with Y up and negative for clockwise. The
    ''' unit square (0,0),(1,0),(1,1),(0,1) gives 1 + 1 = 2, halved to 1. A repeated closing vertex
    ''' adds a zero-area triangle, and fewer than three points give 0.
    ''' </summary>
    Friend Function AreaOfPolygon(ByVal sPoints As List(Of unEdPoint)) As Double
        Dim Result As Double = 0
        Dim a As Double = 0
        For i As Integer = 1 To sPoints.Count - 2
            a = Area2(sPoints.Item(0), sPoints.Item(i), sPoints.Item(i + 1))
            Result = Result + a
        Next
        Return Result / 2.0D
    End Function

    ''' <summary>
    ''' Cross product of b - a and c - a: twice the signed area of triangle a, b, c, positive when a
    ''' → b → c turns counterclockwise.
    ''' </summary>
    Private Function Area2(ByVal a As unEdPoint, ByVal b As unEdPoint, ByVal c As unEdPoint) As Double
        Return (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
    End Function
#End Region

#Region "centroid of polygon"

    ''' <summary>
    ''' Returns the area centroid from FindCG when it lies inside the bounding box of the vertices,
    ''' otherwise the plain mean of the vertices. The box test falls back to the mean when FindCG's
    ''' result lies outside the vertices' extent, as can happen when the net area is 0 and CG is
    ''' left unscaled. Only X and Y are set, and a repeated closing vertex counts twice in the mean.
    ''' </summary>
    Friend Function GetCentroidOfPolygon(ByVal sPoints As List(Of unEdPoint)) As unEdPoint
        Dim Result As New unEdPoint
        Try
            Dim xred, yred As Double 'min max dimension of polygon
            Dim xmax, ymax As Double 'min max dimension of polygon
            Dim CG As New unEdPoint 'Center of gravity
            FindCG(sPoints.Count, sPoints, CG)
            xred = sPoints.Item(0).X
            yred = sPoints.Item(0).Y
            xmax = sPoints.Item(0).X
            ymax = sPoints.Item(0).Y
            For i As Integer = 1 To sPoints.Count - 1
                If sPoints.Item(i).X < xred Then xred = sPoints.Item(i).X
                If sPoints.Item(i).X > xmax Then xmax = sPoints.Item(i).X
                If sPoints.Item(i).Y < yred Then yred = sPoints.Item(i).Y
                If sPoints.Item(i).Y > ymax Then ymax = sPoints.Item(i).Y
            Next
            If xred <= CG.X And CG.X <= xmax And yred <= CG.Y And CG.Y <= ymax Then
                Result.X = CG.X
                Result.Y = CG.Y
            Else
                Result.X = 0.0D
                Result.Y = 0.0D
                For i As Integer = 0 To sPoints.Count - 1
                    Result.X += sPoints.Item(i).X
                    Result.Y += sPoints.Item(i).Y
                Next
                Result.X = Result.X / sPoints.Count
                Result.Y = Result.Y / sPoints.Count
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:GetCentroidOfPolygon", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Area-weighted mean of the fan triangle centroids. Area2 gives twice each triangle's area and
    ''' Centroid3 three times its centroid, and A is twice the total area. Dividing the weighted sum
    ''' by 3·A cancels both factors: Σ(2aᵢ·3cᵢ) / (3·Σ2aᵢ) = Σaᵢcᵢ / Σaᵢ. When A is 0 the sums stay
    ''' undivided.
    ''' </summary>
    Private Sub FindCG(ByVal n As Long, ByVal sPoints As List(Of unEdPoint), ByRef CG As unEdPoint)
        Try
            Dim A As Double 'A = area
            Dim Cp As New unEdPoint
            CG.X = 0.0D
            CG.Y = 0.0D
            For i As Integer = 1 To sPoints.Count - 2
                Centroid3(sPoints.Item(0), sPoints.Item(i), sPoints.Item(i + 1), Cp)
                Dim Areai As Double = Area2(sPoints.Item(0), sPoints.Item(i), sPoints.Item(i + 1))
                CG.X = CG.X + Areai * Cp.X
                CG.Y = CG.Y + Areai * Cp.Y
                A = A + Areai
            Next
            If A <> 0 Then CG.X = CG.X / (3 * A)
            If A <> 0 Then CG.Y = CG.Y / (3 * A)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:FindCG", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sum of the three vertices, which is three times the triangle centroid; FindCG divides the 3
    ''' out.
    ''' </summary>
    Private Sub Centroid3(ByVal p1 As unEdPoint, ByVal p2 As unEdPoint, ByVal p3 As unEdPoint, ByRef c As unEdPoint)
        c.X = p1.X + p2.X + p3.X
        c.Y = p1.Y + p2.Y + p3.Y
    End Sub
#End Region

#End Region

#Region "linear interpolation between two points"
    ''' <summary>
    ''' Value at dx on the line through (x1,y1) and (x2,y2): (0,10) and (4,30) at dx 1 give 5·1 + 10
    ''' = 15. A dx outside x1..x2 is extrapolated. When x1 equals x2 the mean of y1 and y2 is
    ''' returned.
    ''' </summary>
    Friend Function LinearInterpolation(ByVal x1 As Double, ByVal y1 As Double, _
                                        ByVal x2 As Double, ByVal y2 As Double, _
                                        ByVal dx As Double) As Double
        Dim Result As Double
        If (x2 - x1) <> 0.0D Then
            Result = (y2 - y1) / (x2 - x1) * (dx - x1) + y1
        Else
            Result = (y1 + y2) / 2.0D
        End If
        Return Result
    End Function
#End Region

#Region "intersection of two polylines"
    ''' <summary>
    ''' Collects every intersection between segments of the two polylines into lst_intersect.
    ''' lst_dist holds, at the same index, the planar distance from the start of first_list along it
    ''' to that point, and both lists are created or cleared first. Points are ordered by segment of
    ''' first_list, then by segment of second_list, so within one first segment they need not be in
    ''' distance order. With including_start_end_vertexes False, points within 0.01 of either
    ''' polyline's first or last vertex are dropped.
    ''' </summary>
    Friend Sub IntersectionOfTwoPolylines(ByVal first_list As List(Of unEdPoint),
                                          ByVal second_list As List(Of unEdPoint),
                                          ByRef lst_intersect As List(Of unEdPoint),
                                          ByRef lst_dist As List(Of Double),
                                          Optional ByVal including_start_end_vertexes As Boolean = True,
                                          Optional ByVal is_line_segment As Boolean = True)
        Try

            If lst_intersect Is Nothing Then
                lst_intersect = New List(Of unEdPoint)
            Else
                lst_intersect.Clear()
            End If
            If lst_dist Is Nothing Then
                lst_dist = New List(Of Double)
            Else
                lst_dist.Clear()
            End If
            ' IP is reused for every pair, and each hit is copied into a new point before being
            ' stored. Its Z is not computed here; UpdateIntersectionPointElevationOn3DPolyline can
            ' fill it in.
            Dim IP As New unEdPoint
            Dim AddV As Boolean 'add vertex
            Dim dd As Double = 0
            Dim dd2 As Double = 0
            Dim min_dist As Double = 0.01
            For i As Integer = 0 To first_list.Count - 2
                For j As Integer = 0 To second_list.Count - 2
                    If IntersectionOfTwoLines(first_list(i), first_list(i + 1), second_list(j), second_list(j + 1), _
                                              IP, True, is_line_segment) Then
                        AddV = True
                        If Not including_start_end_vertexes Then
                            'check if IP is the same with start or end vertex (of first and second list but
                            'not of intersect list)
                            dd2 = PointToPointDistance(first_list(0), IP)
                            If dd2 < min_dist Then
                                AddV = False
                            End If
                            If AddV Then
                                dd2 = PointToPointDistance(first_list(first_list.Count - 1), IP)
                                If dd2 < min_dist Then
                                    AddV = False
                                End If
                            End If
                            If AddV Then
                                dd2 = PointToPointDistance(second_list(0), IP)
                                If dd2 < min_dist Then
                                    AddV = False
                                End If
                            End If
                            If AddV Then
                                dd2 = PointToPointDistance(second_list(second_list.Count - 1), IP)
                                If dd2 < min_dist Then
                                    AddV = False
                                End If
                            End If
                        End If
                        If AddV Then
                            lst_intersect.Add(New unEdPoint(IP.X, IP.Y, IP.Z))
                            ' dd holds the length of first_list before segment i, so dd + dd2 is
                            ' the distance along the first polyline.
                            dd2 = PointToPointDistance(first_list(i), IP)
                            lst_dist.Add(dd + dd2)
                        End If
                    End If
                Next
                dd2 = PointToPointDistance(first_list(i), first_list(i + 1))
                dd += dd2
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:IntersectionOfTwoPolylines:List(Of sellaTiaPoint)", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns, in a new list, all segment intersections with endpoints included, without distances
    ''' or endpoint filtering.
    ''' </summary>
    Friend Function IntersectionOfTwoPolylines(ByVal first_list As List(Of unEdPoint),
                                               ByVal second_list As List(Of unEdPoint)) As List(Of unEdPoint)
        Dim Result As New List(Of unEdPoint)
        Try
            Dim IP As New unEdPoint
            For i As Integer = 0 To first_list.Count - 2
                For j As Integer = 0 To second_list.Count - 2
                    If IntersectionOfTwoLines(first_list(i), first_list(i + 1), second_list(j), second_list(j + 1), _
                                              IP, True, True) Then
                        Result.Add(New unEdPoint(IP.X, IP.Y, IP.Z))
                    End If
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:IntersectionOfTwoPolylines:List(Of sellaTiaPoint)", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Passes the coordinates to Inner_IntersectionOfTwoLines and copies only X and Y into
    ''' intersect_point when an intersection is accepted. intersect_point must already exist, and
    ''' its Z is left alone.
    ''' </summary>
    Private Function IntersectionOfTwoLines(ByVal LineA0 As unEdPoint, ByVal LineA1 As unEdPoint,
                                           ByVal LineB0 As unEdPoint, ByVal LineB1 As unEdPoint, _
                                           ByRef intersect_point As unEdPoint,
                                           Optional ByVal including_vertexes As Boolean = True,
                                       Optional ByVal is_line_segment As Boolean = True) As Boolean
        Dim Result As Boolean = False
        Dim intersectx, intersecty As Double
        Try
            Result = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, _
                                                  LineB1.Y, intersectx, intersecty, including_vertexes, is_line_segment)
            If Result Then
                intersect_point.X = intersectx
                intersect_point.Y = intersecty
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:IntersectionOfTwoLines:sellaTiaPoint", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' True when at least one vertex has a non-zero Z and, where given, the first and last Z lie
    ''' within 0.01 of start_z and end_z; NaN leaves that check out. A null list or one with fewer
    ''' than two points is not 3D, and a polyline lying entirely at Z 0 counts as 2D.
    ''' </summary>
    Friend Function IsPolyline3D(ByVal pol As List(Of unEdPoint),
                                 Optional ByVal start_z As Double = Double.NaN,
                                 Optional ByVal end_z As Double = Double.NaN) As Boolean
        Dim Result As Boolean = False
        If pol IsNot Nothing AndAlso pol.Count > 1 Then
            Dim n_of_points As Integer = pol.Count - 1
            For i As Integer = 0 To n_of_points
                If pol(i).Z <> 0 Then
                    Result = True
                    Exit For
                End If
            Next
            If Result Then
                If Not Double.IsNaN(start_z) Then
                    If Math.Abs(pol(0).Z - start_z) > 0.01 Then
                        Return False
                    End If
                End If
                If Not Double.IsNaN(end_z) Then
                    If Math.Abs(pol(n_of_points).Z - end_z) > 0.01 Then
                        Return False
                    End If
                End If
            End If
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Finds the first segment of pol that passes within 0.01 of pt, counting negative,
    ''' endpoint-clamped distances too, and sets pt.Z by linear interpolation along it using planar
    ''' distances. Segment (0,0,100)-(10,0,110) and pt (4,0) give 100 + 4·(10/10) = 104. If no
    ''' segment is close enough, pt.Z keeps its value.
    ''' </summary>
    Friend Sub UpdateIntersectionPointElevationOn3DPolyline(ByVal pol As List(Of unEdPoint),
                                                            ByRef pt As unEdPoint)
        Dim cp As New unEdPoint
        Dim d As Double = 0
        Dim dmin As Double = -0.01 'zaokruhlovaci chyba
        Dim dmax As Double = 0.01
        For i As Integer = 0 To pol.Count - 2
            d = PointToLineDistance(pol(i), pol(i + 1), pt, cp)
            If dmin <= d AndAlso d <= dmax Then
                'found line on which is point located
                d = PointToPointDistance(pol(i), pol(i + 1))
                Dim dz As Double = pol(i + 1).Z - pol(i).Z
                Dim dd As Double = PointToPointDistance(pol(i), pt)
                'linear
                pt.Z = pol(i).Z + dd * (dz / d)
                'find z value
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Appends to Ix and Iy, which must already exist and are not cleared, the points where the
    ''' two-point line (Line_x, Line_y) meets each polyline segment, endpoints included. Before and
    ''' after that loop, a line end is also added when its X exactly equals the polyline's first or
    ''' last X and its Y lies below the polyline's Y there. Returns True if anything was added.
    ''' </summary>
    Friend Function PolylineLineIntersectionPoints(ByVal Pline_x() As Double, ByVal Pline_y() As Double, ByVal Line_x() As Double, ByVal Line_y() As Double, ByRef Ix As List(Of Double), ByRef Iy As List(Of Double)) As Boolean
        Dim Result As Boolean = False
        Try
            If Line_x(0).Equals(Pline_x(0)) Then
                If Line_y(0) < Pline_y(0) Then
                    Ix.Add(Line_x(0))
                    Iy.Add(Line_y(0))
                    Result = True
                End If
            End If
            Dim x1, y1 As Double
            x1 = 0
            y1 = 0
            For i As Integer = 0 To Pline_x.Length - 2
                If Inner_IntersectionOfTwoLines(Pline_x(i), Pline_y(i), Pline_x(i + 1), _
                          Pline_y(i + 1), Line_x(0), Line_y(0), Line_x(1), Line_y(1), x1, y1, True) Then
                    Ix.Add(x1)
                    Iy.Add(y1)
                    Result = True
                End If
            Next
            If Line_x(1).Equals(Pline_x(Pline_x.Length - 1)) Then
                If Line_y(1) < Pline_y(Pline_x.Length - 1) Then
                    Ix.Add(Line_x(1))
                    Iy.Add(Line_y(1))
                    Result = True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:PolylineLineIntersectionPoints", ex, "")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Parametric intersection: ua is the position along the first line and ub along the second,
    ''' each 0 at the start and 1 at the end. A zero denominator means parallel or collinear lines
    ''' and gives False. With is_line_segment False any crossing of the infinite lines is accepted.
    ''' Otherwise both parameters must lie in 0..1, with the ends allowed only when
    ''' including_vertexes is set.
    ''' </summary>
    Private Function Inner_IntersectionOfTwoLines(ByVal start1x As Double, ByVal start1y As Double, ByVal end1x As Double, _
                                                ByVal end1y As Double, ByVal start2x As Double, ByVal start2y As Double, _
                                                ByVal end2x As Double, ByVal end2y As Double, ByRef intersectx As Double, _
                                                ByRef intersecty As Double, Optional ByVal including_vertexes As Boolean = True, _
                                                Optional ByVal is_line_segment As Boolean = True) As Boolean

        ' Find the point of intersection between
        ' the lines (start1x, start1y)-->(end1x, end1y) and
        ' the line  (start2x, start2y)-->(end2x, end2y ).
        Dim Result As Boolean = False
        Try

            Dim denominator As Double, ua As Double, ub As Double
            Dim A1, A2, A3, A4 As Double

            denominator = (end1x - start1x) * (end2y - start2y) - (end1y - start1y) * (end2x - start2x)

            If (denominator <> 0.0) Then
                A1 = start1y - start2y
                A2 = start1x - start2x
                A3 = end2x - start2x
                A4 = end2y - start2y
                ' For (0,0)-(2,2) and (0,2)-(2,0) the denominator is -8 and ua = ub = 0.5, giving
                ' the point (1,1). intersectx and intersecty are written whenever the lines are
                ' not parallel, even when False is returned.
                ua = (A1 * A3 - A2 * A4) / denominator
                ub = ((start1y - start2y) * (end1x - start1x) - (start1x - start2x) * (end1y - start1y)) / denominator
                intersectx = start1x + ua * (end1x - start1x)
                intersecty = start1y + ua * (end1y - start1y)
                If Not is_line_segment Then
                    Result = True
                Else
                    If including_vertexes Then

                        If ua >= 0 AndAlso ua <= 1 AndAlso ub >= 0 AndAlso ub <= 1 Then
                            Result = True
                        End If
                    Else
                        If ua > 0 AndAlso ua < 1 AndAlso ub > 0 AndAlso ub < 1 Then
                            Result = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMath:Inner_IntersectionOfTwoLines", ex, "")
        End Try
        Return Result
    End Function
#End Region

#Region "intersection of line and circle radius"
    ''' <summary>
    ''' Intersects a circle of radius circle_radius centred at the origin with y = line_k·x + line_t
    ''' by solving (k²+1)x² + 2kt·x + (t² - r²) = 0. Radius 5, k 0 and t 3 give the roots x = ±4
    ''' with y = 3. A tangent line gives the same point twice. For a line that misses the circle h
    ''' is negative, Math.Sqrt returns NaN and all four outputs are NaN. Vertical lines cannot be
    ''' written in this form.
    ''' </summary>
    Friend Sub IntersectionOfLineAndCircle(circle_radius As Double, line_k As Double, line_t As Double,
                                    ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
        Dim D As Double = (line_k ^ 2) + 1
        Dim E As Double = 2 * line_k * line_t
        Dim f As Double = line_t ^ 2 - circle_radius ^ 2
        Dim h As Double = E ^ 2 - 4 * D * f
        x1 = ((-1 * E) + Math.Sqrt(h)) / (2 * D)
        y1 = line_k * x1 + line_t
        x2 = ((-1 * E) - Math.Sqrt(h)) / (2 * D)
        y2 = line_k * x2 + line_t
    End Sub

#End Region

#Region "direction of point from line segment"
    Friend Function DirectionOfPointFromLineSegment(A As unEdPoint, B As unEdPoint, P As unEdPoint) As Integer
        'Returns:
        '-1: P is on left side of segment
        '0: P is on segment line
        '1: P is on right side of segment
        Dim AB As New unEdPoint(B.X - A.X, B.Y - A.Y, B.Z)
        Dim AP As New unEdPoint(P.X - A.X, P.Y - A.Y, P.Z)
        ' The sign comes from the 2D cross product of AB and AP; with Y pointing up, a positive
        ' value is a counterclockwise turn. A (0,0), B (1,0), P (0,1) gives 1·1 - 0·0 = 1. Zero
        ' means P lies on the infinite line through A and B, also beyond the segment's ends, and Z
        ' plays no part.
        Dim d As Double = AB.X * AP.Y - AB.Y * AP.X
        If d > 0 Then
            Return -1
        ElseIf d < 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function
#End Region

#End Region

End Module
