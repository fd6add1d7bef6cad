''' <summary>
''' Point and segment matching use a 0.01 tolerance, while line intersection and chainage
''' matching use 0.001.
''' </summary>
Friend Module unEdImportMath


#Region "3. MATHEMATICS"

    'calculate distance between two 2d points
    Public Function PointToPointDistance(ByVal p1 As sellaTia.TypeLib.unEdPoint, ByVal p2 As sellaTia.TypeLib.unEdPoint) As Double
        ' Only X and Y are used; Z is ignored.
        Return Inner_PointToPointDistance(p1.X, p1.Y, p2.X, p2.Y)
    End Function

    Private Function Inner_PointToPointDistance(ByVal p1x As Double, ByVal p1y As Double, ByVal p2x As Double, ByVal p2y As Double) As Double

        Try
            Return Math.Sqrt((p1x - p2x) ^ 2 + (p1y - p2y) ^ 2)
        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:Inner_PointToPointDistance", ex, "")
        End Try

        ' -1 marks a failed calculation, since a real distance is never negative.
        Return -1

    End Function


    'calculate distance from point to polyline / actual algorithm based to line / distance result and closest point to line /
    Public Function PointToLineDistance(ByVal AB As List(Of sellaTia.TypeLib.unEdPoint),
                                        ByVal start_index As Integer,
                                        ByVal PP As sellaTia.TypeLib.unEdPoint,
                                        ByRef cp As sellaTia.TypeLib.unEdPoint) As Double

        ' Measures PP against the segment from start_index to start_index + 1, so start_index
        ' + 1 must be a valid index. The sign of the result matters. A positive value is the
        ' perpendicular distance to a foot point inside the segment. A negative value is minus
        ' the distance to the nearer endpoint, used when the foot falls outside the segment or
        ' the segment is shorter than 0.01. cp receives the closest point, and a new one is
        ' created when Nothing is passed.
        Try

            If cp Is Nothing Then cp = New sellaTia.TypeLib.unEdPoint

            Dim distance_of_closest_point As Double = -1000
            Dim equal_distance As Double = 0.01
            ' A point within 0.01 of either endpoint counts as lying on the segment, so cp
            ' becomes PP itself and the small positive distance is returned.
            Dim df As Double = PointToPointDistance(AB(start_index), PP)
            If df > equal_distance Then df = PointToPointDistance(AB(start_index + 1), PP)
            If df < equal_distance Then
                cp.Copy(PP)
                Return df
            End If

            'check of point is equal to start or end point by given equal distance
            Dim d2 As Double = PointToPointDistance(AB(start_index), AB(start_index + 1))
            If d2 < equal_distance Then 'start and endpoint are equal
                distance_of_closest_point = (-1) * PointToPointDistance(AB(start_index), PP)
                cp.Copy(AB(start_index))
                Return distance_of_closest_point
            End If

            'distance from PP to line [AB]
            df = ((PP.X - AB(start_index).X) * (AB(start_index + 1).X - AB(start_index).X) + (PP.Y - AB(start_index).Y) * (AB(start_index + 1).Y - AB(start_index).Y)) / (d2 ^ 2)

            ' df now holds the projection parameter t = (AP dot AB) / |AB|^2. Example: A(0,0),
            ' B(10,0), P(4,3) gives t = 0.4, cp = (4,0) and distance 3.
            If 0 <= df AndAlso df <= 1 Then 'closest point is on line AB
                cp.X = AB(start_index).X + df * (AB(start_index + 1).X - AB(start_index).X)
                cp.Y = AB(start_index).Y + df * (AB(start_index + 1).Y - AB(start_index).Y)
                distance_of_closest_point = PointToPointDistance(cp, PP)

            Else 'closest point is outside the line AB
                df = PointToPointDistance(AB(start_index + 1), PP)
                d2 = PointToPointDistance(AB(start_index), PP)
                If df > d2 Then 'closest S or E
                    distance_of_closest_point = (-1) * d2
                    cp.Copy(AB(start_index))
                Else
                    distance_of_closest_point = (-1) * df
                    cp.Copy(AB(start_index + 1))
                End If

            End If

            Return distance_of_closest_point

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:PointToLineDistance:unEdPoint", ex, "")
        End Try

        ' This -1 only follows an exception, and it cannot be told apart from a clamped
        ' endpoint result at distance 1.
        Return -1

    End Function


    'get point on polyline from distance
    'if distance is minus return null reference / if distance is zero return start vertex of line / if distance is equal or larger than length of polyline return null reference
    'find segment / if point is on first or last vertex return that point / if point is inside segment calculate distance and return new vertex
    'index equal -1 - point identification is unknown /  index >=0 - identified point on segment with index
    Public Function GetPointOnPolylineFromDistance(ByVal list_of_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal distance As Double, ByRef segment_index As Integer) As sellaTia.TypeLib.unEdPoint
        ' Walks the polyline by 2D length, and distances within 0.01 of 0 or of the total
        ' length snap to the first or last vertex. Nothing is returned, and segment_index left
        ' unchanged, for a negative distance, a distance beyond the length, fewer than two
        ' points or zero total length. Example: vertices (0,0), (10,0), (10,5) with distance
        ' 12 give (10,2) on segment 1.
        Try

            If list_of_points.Count > 0 Then

                Dim total_length As Double = LengthOfPolyline(list_of_points)

                If total_length > 0 Then

                    Dim EqualDistance As Double = 0.01
                    Dim last_index As Integer = list_of_points.Count - 1

                    'if distance is zero return start point of polyline
                    If Math.Abs(distance) < EqualDistance Then
                        segment_index = 0
                        Return New sellaTia.TypeLib.unEdPoint(list_of_points(0).X, list_of_points(0).Y, list_of_points(0).Z)
                    End If

                    'if distance is equal to poyline length then return endpoint
                    If Math.Abs(total_length - distance) < EqualDistance Then
                        ' segment_index names the segment that ends at the last vertex, not
                        ' the vertex itself.
                        segment_index = last_index - 1
                        Return New sellaTia.TypeLib.unEdPoint(list_of_points(last_index).X, list_of_points(last_index).Y, list_of_points(last_index).Z)
                    End If

                    'if distance is larger than poyline length then return nothing
                    'if distance is larger than 0 and smaller than polyline length
                    'then find right segment
                    If distance >= 0 AndAlso total_length >= distance Then

                        Dim maximality_of_segment_index = last_index - 1
                        Dim new_distance As Double = distance
                        Dim new_point As sellaTia.TypeLib.unEdPoint = Nothing

                        For i = 0 To maximality_of_segment_index
                            new_point = GetPointOnLineSegmentByDistance(list_of_points(i), list_of_points(i + 1), new_distance)
                            ' Nothing means the remaining distance lies past this segment, or
                            ' the segment has zero length, so its length is subtracted before
                            ' the next one is tried.
                            If new_point Is Nothing Then
                                new_distance -= PointToPointDistance(list_of_points(i), list_of_points(i + 1))
                            Else
                                segment_index = i
                                Return new_point
                            End If
                        Next

                    End If

                End If

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnPolylineFromDistance", ex, "")
        End Try

        Return Nothing

    End Function


    'calculate new point on line segment dirrectly from line start by given line vertexes and distance
    Public Function GetPointOnLineSegmentByDistance(ByVal start_point As sellaTia.TypeLib.unEdPoint, ByVal end_point As sellaTia.TypeLib.unEdPoint, ByVal distance As Double) As sellaTia.TypeLib.unEdPoint
        ' Returns a new point at the given 2D distance from start_point, with Z changing in
        ' proportion to that horizontal distance. Nothing is returned for a zero-length
        ' segment, a negative distance or one beyond the end, after 0.01 snapping to either
        ' end.
        Try

            Dim total_distance As Double = PointToPointDistance(start_point, end_point)

            If total_distance > 0 Then

                Dim EqualDistance As Double = 0.01

                'if distance is zero return start point of line
                If Math.Abs(distance) < EqualDistance Then Return New sellaTia.TypeLib.unEdPoint(start_point.X, start_point.Y, start_point.Z)

                'if distance is equal to line length then return endpoint
                If Math.Abs(total_distance - distance) < EqualDistance Then Return New sellaTia.TypeLib.unEdPoint(end_point.X, end_point.Y, end_point.Z)

                'if distance is between 0 and line length
                'then calculate the new point
                If distance >= 0 AndAlso total_distance >= distance Then

                    Dim delta_x As Double = end_point.X - start_point.X
                    Dim delta_y As Double = end_point.Y - start_point.Y
                    Dim delta_z As Double = end_point.Z - start_point.Z

                    Dim sx As Double = delta_x / total_distance
                    Dim sy As Double = delta_y / total_distance
                    Dim sz As Double = delta_z / total_distance

                    Return New sellaTia.TypeLib.unEdPoint(start_point.X + (sx * distance), start_point.Y + (sy * distance), start_point.Z + (sz * distance))

                End If

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnLineFromDistance", ex, "")
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' The distance here is not limited to the segment: negative values go behind origin_point
    ''' and larger ones go beyond direction_point. Coincident points or an exception yield a
    ''' copy of origin_point.
    ''' </summary>
    Public Function GetPointOnVectorByDistance(ByVal origin_point As sellaTia.TypeLib.unEdPoint, ByVal direction_point As sellaTia.TypeLib.unEdPoint, ByVal distance As Double) As sellaTia.TypeLib.unEdPoint
        Try

            Dim line_length As Double = PointToPointDistance(origin_point, direction_point)

            If line_length > 0 Then

                Dim EqualDistance As Double = 0.01

                'if distance is zero return start point of line
                If Math.Abs(distance) < EqualDistance Then Return New sellaTia.TypeLib.unEdPoint(origin_point.X, origin_point.Y, origin_point.Z)

                'if distance is equal to line length then return endpoint
                If Math.Abs(line_length - distance) < EqualDistance Then Return New sellaTia.TypeLib.unEdPoint(direction_point.X, direction_point.Y, direction_point.Z)

                Dim delta_x As Double = direction_point.X - origin_point.X
                Dim delta_y As Double = direction_point.Y - origin_point.Y
                Dim delta_z As Double = direction_point.Z - origin_point.Z

                Dim sx As Double = delta_x / line_length
                Dim sy As Double = delta_y / line_length
                Dim sz As Double = delta_z / line_length

                Return New sellaTia.TypeLib.unEdPoint(origin_point.X + (sx * distance), origin_point.Y + (sy * distance), origin_point.Z + (sz * distance))

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnLineDirectionWithDistance", ex, "")
        End Try

        Return New sellaTia.TypeLib.unEdPoint(origin_point.X, origin_point.Y, origin_point.Z)

    End Function


    'for given polyline and two points on it return part of polyline between two points
    Public Function GetPartOfPolyline(ByVal source_list_of_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal start_point As sellaTia.TypeLib.unEdPoint, ByVal end_point As sellaTia.TypeLib.unEdPoint) As List(Of sellaTia.TypeLib.unEdPoint)

        ' Returns copies of start_point, the vertices strictly between the two points, and
        ' end_point, in polyline order. Each point is looked up first as a vertex and then on
        ' a segment. An empty list comes back if either point is not found or the start lies
        ' after the end. Example: vertices V0..V4 with the start on segment 1 and the end on
        ' V3 give start, V2, end.
        Dim list_of_points As New List(Of sellaTia.TypeLib.unEdPoint)

        Try
            Dim closest_point As New sellaTia.TypeLib.unEdPoint

            Dim last_vertex_index As Integer = source_list_of_points.Count - 2
            Dim start_index As Integer = IsPointOnPolylineVertex(source_list_of_points, start_point)
            If start_index < 0 Then start_index = IsPointOnPolylineSegment(source_list_of_points, start_point)

            Dim reached_end_vertex As Boolean = True
            Dim end_index As Integer = IsPointOnPolylineVertex(source_list_of_points, end_point)
            If end_index < 0 Then
                end_index = IsPointOnPolylineSegment(source_list_of_points, end_point)
                reached_end_vertex = False
            End If

            If start_index > -1 AndAlso end_index > -1 AndAlso start_index <= end_index Then

                list_of_points.Add(New sellaTia.TypeLib.unEdPoint(start_point))

                ' If start_point is a vertex, that vertex is already represented by
                ' start_point; if it lies on segment i, vertex i lies before it. In both cases
                ' copying starts at the next index.
                start_index += 1

                If start_index <= end_index Then

                    For index = start_index To end_index

                        ' A matched end vertex is skipped because end_point is appended below.
                        ' When end_point lies on a segment, that segment's start vertex is
                        ' still kept.
                        If index = end_index AndAlso reached_end_vertex = True Then Exit For

                        list_of_points.Add(New sellaTia.TypeLib.unEdPoint(source_list_of_points(index)))

                    Next

                End If

                list_of_points.Add(New sellaTia.TypeLib.unEdPoint(end_point))

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPartOfPolyline", ex, "")
        End Try


        Return list_of_points

    End Function


    'calculate if given point is on any vertex of polyline
    Public Function IsPointOnPolylineVertex(ByVal polyline_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal checked_point As sellaTia.TypeLib.unEdPoint) As Integer
        Try

            Dim equal_distance As Double = 0.01
            Dim d As Double = 0
            For i = 0 To polyline_points.Count - 1
                d = PointToPointDistance(polyline_points(i), checked_point)
                ' The comparison with the 0.01 tolerance is strict, and the first vertex in
                ' range wins, so near-duplicate vertices resolve to the lower index. Returns
                ' -1 when none matches, for an empty list, or on error.
                If equal_distance > d Then Return i
            Next

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:IsPointOnPolylineVertex", ex, "")
        End Try

        Return -1

    End Function


    'calculate if given point is on any segment of polyline
    'return starting point of the segment / return index of starting segment point / return -1 if point is not on the segment
    Public Function IsPointOnPolylineSegment(ByVal polyline_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal checked_point As sellaTia.TypeLib.unEdPoint) As Integer
        Try

            Dim closest_point As New sellaTia.TypeLib.unEdPoint
            Dim EqualDistance As Double = 0.01
            Dim d As Double = 0
            For i = 0 To polyline_points.Count - 2
                d = PointToLineDistance(polyline_points, i, checked_point, closest_point)
                ' Both signs are accepted, so a point within 0.01 of the segment or of its
                ' nearer endpoint matches. The first matching segment wins, so a point on a
                ' shared vertex returns the lower index.
                If -1 * EqualDistance < d AndAlso d < EqualDistance Then Return i
            Next

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:IsPointOnPolylineSegment", ex, "")
        End Try

        Return -1

    End Function

    'addressrelative - for this point polyline of polylines calculate addresrelative from profileload.calculateprofile.vb
    Public Function GetRelativeAddressOfPointOnPolyline(ByVal polyline_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal checked_point As sellaTia.TypeLib.unEdPoint) As Single

        ' Gives the point's position as a percentage of the polyline length; for example,
        ' position 25 on a polyline 200 long gives 12.5. A point not on the polyline gives a
        ' negative value. A zero-length polyline gives infinity or NaN, since Double division
        ' does not throw.
        Dim addressrelative As Double = -1

        Try
            'position of this point
            addressrelative = GetPositionOfPointOnPolyline(polyline_points, checked_point)

            'length of this polyline
            Dim dLength As Double = LengthOfPolyline(polyline_points, 0, polyline_points.Count - 1)

            'addressrelative = 0% - 100% for this point: from start to end of polyline 
            addressrelative = 100 * (addressrelative / dLength)

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetRelativeAddressOfPointOnPolyline", ex, "")
        End Try

        Return addressrelative

    End Function

    'returns position of point on polygon 0.0 - polyline length
    'if point is outside polynline vertex then function return -1
    'if point is on polynline vertex then function return length of corresponding polyline length from chainage = 0.00
    'if point is on polynline segment then function return length of corresponding polyline length from chainage = 0.00 plus length of segment from start voertex to checked point
    Public Function GetPositionOfPointOnPolyline(ByVal polyline_points As List(Of sellaTia.TypeLib.unEdPoint), ByVal checked_point As sellaTia.TypeLib.unEdPoint) As Single

        ' -1 means the point is within 0.01 of neither a vertex nor a segment. Vertex matches
        ' are tried first. The result is narrowed to Single.
        Dim position_pp As Double = -1

        Try

            Dim length_of_segment As Double = 0

            Dim index_vertex As Integer = IsPointOnPolylineVertex(polyline_points, checked_point)
            If index_vertex > -1 Then 'poin on vertex of line
                If index_vertex = 0 Then
                    position_pp = 0.0
                Else
                    position_pp = LengthOfPolyline(polyline_points, 0, index_vertex)
                End If
            Else
                Dim index_segment As Integer = IsPointOnPolylineSegment(polyline_points, checked_point)
                If index_segment > -1 Then 'point on base line segment of polyline
                    If index_segment = 0 Then
                        position_pp = 0.0
                    Else
                        position_pp = LengthOfPolyline(polyline_points, 0, index_segment)
                    End If
                    length_of_segment = PointToPointDistance(polyline_points(index_segment), checked_point)
                    position_pp = position_pp + length_of_segment
                End If
            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPositionOfPointOnPolyline", ex, "")
        End Try

        Return position_pp

    End Function


    'calculate total length of polyline
    Public Function LengthOfPolyline(ByVal arrPoints As List(Of sellaTia.TypeLib.unEdPoint)) As Double
        Return LengthOfPolyline(arrPoints, 0, arrPoints.Count - 1)
    End Function

    'length Of polyline from start_index to end_index
    Public Function LengthOfPolyline(ByVal arrPoints As List(Of sellaTia.TypeLib.unEdPoint), ByVal start_index As Integer, ByVal end_index As Integer) As Double

        ' Sums 2D segment lengths from start_index to end_index. Returns 0 for fewer than two
        ' points, an empty or reversed range, an index out of range, or an exception.
        Try

            If arrPoints.Count > 1 AndAlso
               start_index < end_index AndAlso
               start_index > -1 AndAlso
               end_index < arrPoints.Count Then

                Dim dTotalLength As Double = 0
                Dim dSegmentLength As Double = 0

                For i = start_index To end_index - 1

                    dSegmentLength = PointToPointDistance(arrPoints(i), arrPoints(i + 1))
                    dTotalLength = dTotalLength + dSegmentLength

                Next

                Return dTotalLength

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:LengthOfPolyline", ex, "")
        End Try

        Return 0

    End Function


    'give list of points - points of intersections 
    Public Function IntersectionOfTwoPolylines(ByVal first_list As List(Of sellaTia.TypeLib.unEdPoint),
                                               ByVal second_list As List(Of sellaTia.TypeLib.unEdPoint),
                                               Optional ByVal get_z_value As Boolean = False) As List(Of sellaTia.TypeLib.unEdPoint)

        ' Tests every segment of the first list against every segment of the second, endpoints
        ' included. A crossing exactly on a vertex is reported once for each segment pair that
        ' touches it, so the result can hold duplicates. Lists with fewer than two points give
        ' an empty result.
        Dim list_of_intersects As New List(Of sellaTia.TypeLib.unEdPoint)

        Try

            ' One scratch point is reused for every test, so each hit is copied before it is
            ' stored.
            Dim intersect_point As New sellaTia.TypeLib.unEdPoint

            Dim LastSeg1 = first_list.Count - 2
            Dim LastSeg2 = second_list.Count - 2

            For i = 0 To LastSeg1
                For j = 0 To LastSeg2

                    'both segments are in check wheter there are intersection (with or without y value) -> true or -> false
                    'if true - save point of intersection
                    If IntersectionOfTwoLines(first_list(i), first_list(i + 1), second_list(j), second_list(j + 1), intersect_point, True, True, get_z_value) Then list_of_intersects.Add(New sellaTia.TypeLib.unEdPoint(intersect_point))

                Next
            Next

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:IntersectionOfTwoPolylines:unEdPoint", ex, "")
        End Try

        Return list_of_intersects

    End Function

    Public Function IntersectionOfTwoLines(ByVal LineA0 As sellaTia.TypeLib.unEdPoint,
                                           ByVal LineA1 As sellaTia.TypeLib.unEdPoint,
                                           ByVal LineB0 As sellaTia.TypeLib.unEdPoint,
                                           ByVal LineB1 As sellaTia.TypeLib.unEdPoint,
                                           ByRef intersect_point As sellaTia.TypeLib.unEdPoint,
                                           Optional ByVal including_vertexes As Boolean = True,
                                           Optional ByVal is_line_segment As Boolean = True,
                                           Optional ByVal get_z_value As Boolean = False) As Boolean

        Dim has_intersection As Boolean = False

        Try
            Dim intersectx As Double
            Dim intersecty As Double

            has_intersection = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, intersectx, intersecty, including_vertexes, is_line_segment)

            If has_intersection Then

                intersect_point.X = intersectx
                intersect_point.Y = intersecty

                If get_z_value Then
                    Dim delta_x As Double
                    Dim delta_y As Double
                    Dim delta_z As Double
                    Dim line_length As Double
                    Dim position_of_intersect As Double

                    delta_x = Math.Pow((LineA0.X - LineA1.X), 2)
                    delta_y = Math.Pow((LineA0.Y - LineA1.Y), 2)
                    line_length = delta_x + delta_y
                    line_length = Math.Sqrt(line_length)

                    delta_z = LineA1.Z - LineA0.Z

                    delta_x = Math.Pow((LineA0.X - intersectx), 2)
                    delta_y = Math.Pow((LineA0.Y - intersecty), 2)
                    position_of_intersect = delta_x + delta_y
                    position_of_intersect = Math.Sqrt(position_of_intersect)

                    Dim value_z1 As Double = LineA0.Z
                    ' A zero-length line, or a hit on its first point, keeps that point's Z.
                    If line_length <> 0 AndAlso position_of_intersect <> 0 Then value_z1 = value_z1 + (position_of_intersect * (delta_z / line_length))

                    delta_x = Math.Pow((LineB0.X - LineB1.X), 2)
                    delta_y = Math.Pow((LineB0.Y - LineB1.Y), 2)
                    line_length = delta_x + delta_y
                    line_length = Math.Sqrt(line_length)

                    delta_z = LineB1.Z - LineB0.Z

                    delta_x = Math.Pow((LineB0.X - intersectx), 2)
                    delta_y = Math.Pow((LineB0.Y - intersecty), 2)
                    position_of_intersect = delta_x + delta_y
                    position_of_intersect = Math.Sqrt(position_of_intersect)

                    Dim value_z2 As Double = LineB0.Z
                    If line_length <> 0 AndAlso position_of_intersect <> 0 Then value_z2 = value_z2 + (position_of_intersect * (delta_z / line_length))

                    If value_z1 > value_z2 Then
                        intersect_point.Z = value_z1
                    Else
                        intersect_point.Z = value_z2
                    End If
                End If
            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:IntersectionOfTwoLines:PointF", ex, "")
        End Try

        Return has_intersection

    End Function

    ''' <summary>
    ''' Each line is put into the form a*x + b*y = c and solved by Cramer's rule. Example:
    ''' (0,0)-(2,2) and (0,2)-(2,0) give a1 = 2, b1 = -2, c1 = 0, a2 = -2, b2 = -2, c2 = -4,
    ''' denominator -8, and intersection (1,1).
    ''' </summary>
    Private Function Inner_IntersectionOfTwoLines(ByVal line1_x1 As Double,
                                                  ByVal line1_y1 As Double,
                                                  ByVal line1_x2 As Double,
                                                  ByVal line1_y2 As Double,
                                                  ByVal line2_x1 As Double,
                                                  ByVal line2_y1 As Double,
                                                  ByVal line2_x2 As Double,
                                                  ByVal line2_y2 As Double,
                                                  ByRef intersectx As Double,
                                                  ByRef intersecty As Double,
                                                  Optional ByVal including_vertexes As Boolean = True,
                                                  Optional ByVal is_line_segment As Boolean = True) As Boolean

        Dim has_intersection As Boolean = False

        Try
            Const equal_distance As Double = 0.001

            'based to defined sub line there is vector ax + by = c
            Dim a1 As Double = line1_y2 - line1_y1
            Dim b1 As Double = line1_x1 - line1_x2
            Dim c1 As Double = a1 * line1_x1 + b1 * line1_y1

            Dim a2 As Double = line2_y2 - line2_y1
            Dim b2 As Double = line2_x1 - line2_x2
            Dim c2 As Double = a2 * line2_x1 + b2 * line2_y1

            Dim denominator As Double = a1 * b2 - a2 * b1

            ' A zero denominator means the lines are parallel or collinear, or a segment has
            ' zero length. No intersection is reported then, even for overlapping collinear
            ' segments.
            If denominator <> 0 Then

                ' The outputs are written whenever the lines are not parallel, even when the
                ' point then fails the segment checks and False is returned.
                intersectx = ((b2 * c1) - (b1 * c2)) / denominator
                intersecty = ((a1 * c2) - (a2 * c1)) / denominator

                ' The point already lies on both infinite lines, so being inside both bounding
                ' boxes, with a 0.001 margin, is enough to place it on both segments.
                If is_line_segment Then

                    Dim diff1X = intersectx - Math.Min(line1_x1, line1_x2)
                    Dim diff2X = Math.Max(line1_x1, line1_x2) - intersectx

                    If -1 * equal_distance < diff1X AndAlso -1 * equal_distance < diff2X Then

                        Dim diff1Y = intersecty - Math.Min(line1_y1, line1_y2)
                        Dim diff2Y = Math.Max(line1_y1, line1_y2) - intersecty

                        If -1 * equal_distance < diff1Y AndAlso -1 * equal_distance < diff2Y Then

                            diff1X = intersectx - Math.Min(line2_x1, line2_x2)
                            diff2X = Math.Max(line2_x1, line2_x2) - intersectx

                            If -1 * equal_distance < diff1X AndAlso -1 * equal_distance < diff2X Then

                                diff1Y = intersecty - Math.Min(line2_y1, line2_y2)
                                diff2Y = Math.Max(line2_y1, line2_y2) - intersecty

                                If -1 * equal_distance < diff1Y AndAlso -1 * equal_distance < diff2Y Then

                                    ' With including_vertexes False, a hit within 0.001 of any
                                    ' of the four endpoints is dropped, so segments that only
                                    ' touch at an end do not count as crossing.
                                    If including_vertexes Then

                                        has_intersection = True

                                    Else 'check if intersect point is identical with adjacent line segment points

                                        If Inner_PointToPointDistance(line1_x1, line1_y1, intersectx, intersecty) <= equal_distance OrElse
                                           Inner_PointToPointDistance(line1_x2, line1_y2, intersectx, intersecty) <= equal_distance OrElse
                                           Inner_PointToPointDistance(line2_x1, line2_y1, intersectx, intersecty) <= equal_distance OrElse
                                           Inner_PointToPointDistance(line2_x2, line2_y2, intersectx, intersecty) <= equal_distance Then

                                            has_intersection = False

                                        Else

                                            has_intersection = True

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                Else

                    has_intersection = True

                End If

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:Inner_IntersectionOfTwoLines", ex, "")
        End Try

        Return has_intersection

    End Function


    'get intersection of horizontal and vertical data and create new vertexes for horizontal polyline
    Public Function GetIntersectionOfHorizontalAndVerticalPointLists(ByVal horizontal_polyline As List(Of sellaTia.TypeLib.unEdPoint),
                                                                     ByVal vertical_data As List(Of sellaTia.TypeLib.unEdPoint)) As List(Of sellaTia.TypeLib.unEdPoint)
        ' Treats vertical_data as pairs of chainage in X and height in Z, in ascending X. It
        ' sets Z on the horizontal vertices from those heights and inserts a vertex at each
        ' vertical chainage that falls between two vertices. Both input lists are changed in
        ' place, while the returned list holds copies. Returns Nothing on error, including an
        ' empty vertical_data.
        Try
            Dim new_horizontal_polyline As New List(Of sellaTia.TypeLib.unEdPoint)

            Dim new_point As sellaTia.TypeLib.unEdPoint

            '1. Find chainages with Z values and set Z for existing vertexes of horizontal polyline
            Dim list_new_X As New List(Of Double)

            ' list_new_X holds the cumulative 2D chainage of each horizontal vertex; for
            ' example, vertices (0,0), (3,4), (3,10) give 0, 5, 11. It must stay index-aligned
            ' with new_horizontal_polyline.
            list_new_X.Add(0)

            Dim length_of_segment As Double = 0
            Dim last_vertical_data_index As Integer
            Dim last_horizontal_data_index As Integer = horizontal_polyline.Count - 1
            For i = 1 To last_horizontal_data_index

                'get length of horizontal polyline in i-th interval (length of polyline between horizontal_polyline(i) and horizontal_polyline(i - 1) vertex)
                length_of_segment = PointToPointDistance(horizontal_polyline(i), horizontal_polyline(i - 1))

                'add new value to list_new_X
                list_new_X.Add(list_new_X(i - 1) + length_of_segment)

            Next

            'check if x-coordinate of vertical data is bigger than 0 and insert point on X=0 if needed
            If vertical_data(0).X > 0 Then
                ' The first height is carried back to chainage 0 so vertices before the first
                ' vertical sample still get a value.
                new_point = New sellaTia.TypeLib.unEdPoint(0, 0, vertical_data(0).Z)
                vertical_data.Insert(0, new_point)
            End If

            last_vertical_data_index = vertical_data.Count - 1
            'check if last x-coordinate of vertical data is smaller than last x-coordinate of horizontal data and insert point if needed
            If vertical_data(last_vertical_data_index).X < list_new_X(last_horizontal_data_index) Then
                new_point = New sellaTia.TypeLib.unEdPoint(list_new_X(last_horizontal_data_index), 0, vertical_data(last_vertical_data_index).Z)
                vertical_data.Add(new_point)
            End If

            'find out values of z coordinate for each horizontal point
            For i = 0 To last_horizontal_data_index
                ' Vertices with no equal or bracketing chainage keep their existing Z. Writing
                ' the point back afterwards keeps the change whether unEdPoint is a class or a
                ' structure.
                new_point = horizontal_polyline(i)
                For j = 0 To last_vertical_data_index
                    If Math.Abs(list_new_X(i) - vertical_data(j).X) < 0.001 Then
                        'x coordinates of new horizontal data and vertical point are equal
                        'new point's z coordinate = vertical point's z coordinate
                        new_point.Z = vertical_data(j).Z
                        Exit For
                    Else
                        If j > 0 AndAlso
                           vertical_data(j - 1).X < list_new_X(i) AndAlso
                           list_new_X(i) < vertical_data(j).X Then
                            'x coordinates of new horizontal data(i) is between two succesive x-coordinates (vertical_data(j - 1) and vertical_data(j))
                            'calculate z coordinate for new point by linear interpolation (y is z and x is x ;) )
                            new_point.Z = LinearInterpolation(vertical_data(j - 1).X, vertical_data(j - 1).Z,
                                                              vertical_data(j).X, vertical_data(j).Z, list_new_X(i))
                            Exit For
                        End If
                    End If
                Next
                'assign new point with z coordinate to i-th point of horizontal polyline
                horizontal_polyline(i) = new_point
            Next

            'create and fill new_horizontal_polyline, with the new horizontal data points
            For i = 0 To last_horizontal_data_index
                Dim uep As sellaTia.TypeLib.unEdPoint = horizontal_polyline(i)
                new_horizontal_polyline.Add(New sellaTia.TypeLib.unEdPoint(uep.X, uep.Y, uep.Z))
                uep = Nothing
            Next


            '2. Find extra chainages from vertical data and insert extra vertexes in new_horizontal_polyline if needed
            For i = 0 To last_vertical_data_index

                ' The count is read again for each vertical point because the inserts below
                ' grow the list.
                last_horizontal_data_index = new_horizontal_polyline.Count - 1
                For j = 0 To last_horizontal_data_index

                    If Math.Abs(vertical_data(i).X - list_new_X(j)) < 0.001 Then
                        'x coordinates of new horizontal data and vertical point are equal
                        'do nothing
                        Exit For
                    Else
                        If j > 0 AndAlso
                           list_new_X(j - 1) < vertical_data(i).X AndAlso
                           vertical_data(i).X < list_new_X(j) Then
                            ' The new vertex's Z is interpolated between its two neighbours,
                            ' which already carry heights from the first pass.
                            new_point = GetPointOnLineSegmentByDistance(new_horizontal_polyline(j - 1), new_horizontal_polyline(j), vertical_data(i).X - list_new_X(j - 1))
                            If new_point Is Nothing Then
                                Exit For
                            Else
                                new_horizontal_polyline.Insert(j, new_point)
                                ' Inserting the chainage at the same index keeps list_new_X
                                ' aligned with the polyline for later vertical points.
                                list_new_X.Insert(j, vertical_data(i).X)
                                Exit For
                            End If
                        End If
                    End If

                Next

            Next

            Return new_horizontal_polyline

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:IntersectionOfTwoPolylines:unEdPoint", ex, "")

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Straight-line interpolation that also extrapolates outside x1..x2. Example: (0,10) and
    ''' (10,20) at dx 4 give 14. Equal x values return the mean of y1 and y2.
    ''' </summary>
    Friend Function LinearInterpolation(ByVal x1 As Double, ByVal y1 As Double,
                                        ByVal x2 As Double, ByVal y2 As Double,
                                        ByVal dx As Double) As Double

        If x2 - x1 <> 0 Then
            Return ((y2 - y1) / (x2 - x1)) * (dx - x1) + y1
        Else 'vertical line
            Return (y2 + y1) / 2
        End If

    End Function


    'calculate slope of a segment
    Public Function SmernicePrimky(ByVal a As sellaTia.TypeLib.unEdPoint, ByVal b As sellaTia.TypeLib.unEdPoint) As Double
        ' Uses the module's own convention from Inner_SmernicePrimky: 0 for vertical segments
        ' and NaN for horizontal ones.
        Return Inner_SmernicePrimky(a.X, a.Y, b.X, b.Y)
    End Function

    ''' <summary>
    ''' Returns 0 when the two X values are equal (a vertical segment or coincident points) and
    ''' NaN when the Y values are equal (a horizontal segment). This is the reverse of the usual
    ''' slope convention. AngleOfLine_Smernice and GetPointOnPerpendicularLine branch on exactly
    ''' these two values, so changing them changes their results.
    ''' </summary>
    Private Function Inner_SmernicePrimky(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        Dim smernica As Double = 0

        If x2 - x1 <> 0 Then
            If y2 - y1 <> 0 Then
                smernica = (y2 - y1) / (x2 - x1)
            Else
                smernica = Double.NaN
            End If
        Else
            smernica = 0
        End If

        Return smernica

    End Function


    'calculate new point on line segment by point, distance and slope value
    'p_line_from is point of prev vertex of polyline segment
    'p_on_line is point of segment from we are starting to measure
    Public Function GetPointOnLineGivenByPointAndSlope(ByVal p_line_from As sellaTia.TypeLib.unEdPoint, ByVal p_on_line As sellaTia.TypeLib.unEdPoint, ByVal distance As Double, ByVal slope As Double) As sellaTia.TypeLib.unEdPoint

        ' A slope of 0 moves the point along +X and NaN moves it along Y. Otherwise the point
        ' moves |distance| along the direction atan(slope), and
        ' DirectionOfPointFromLineSegment picks the side: positive distances land right of the
        ' direction from p_line_from to p_on_line, negative ones left. Z is kept from
        ' p_on_line.
        Try

            If distance = 0 Then
                Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y, p_on_line.Z)
            End If

            If slope = 0 Then
                Return New sellaTia.TypeLib.unEdPoint(p_on_line.X + distance, p_on_line.Y, p_on_line.Z)
            End If

            If Double.IsNaN(slope) Then
                If p_line_from.X < p_on_line.X Then
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y - distance, p_on_line.Z)
                Else
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y + distance, p_on_line.Z)
                End If
            End If

            Dim angle As Double = Math.Atan(slope)
            Dim delta_x As Double = distance * Math.Cos(angle)
            Dim delta_y As Double = distance * Math.Sin(angle)

            Dim pp As New sellaTia.TypeLib.unEdPoint(p_on_line.X - delta_x, p_on_line.Y - delta_y, p_on_line.Z)

            Dim direction_index = DirectionOfPointFromLineSegment(p_line_from, p_on_line, pp)

            If (distance > 0 AndAlso direction_index = -1) OrElse (distance < 0 AndAlso direction_index = 1) Then
                pp.X = p_on_line.X + delta_x
                pp.Y = p_on_line.Y + delta_y
            End If

            Return pp

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnLineGivenByPointAndSlope", ex, "")
        End Try

        Return Nothing

    End Function


    'for given points calculate angle between line segment point a and point b and positive X coordinate axis (ccw system)
    Public Function AngleOfLine_Smernice(ByVal a As sellaTia.TypeLib.unEdPoint, ByVal b As sellaTia.TypeLib.unEdPoint) As Double
        Return AngleOfLine_Smernice(a.X, a.Y, b.X, b.Y)
    End Function

    'for given points calculate angle between line segment point a and point b and positive X coordinate axis (ccw system)
    Public Function AngleOfLine_Smernice(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        'primary value of line's angle is 0 degree
        Dim angleofline As Double = 0

        'slope of the line - calculate it
        Dim smernica As Double = Inner_SmernicePrimky(x1, y1, x2, y2)

        ' Here smernica 0 means equal X values, so the line is vertical: 90 when going up, and
        ' 270 otherwise, including for coincident points. Results are in degrees,
        ' counter-clockwise from +X, within [0, 360).
        If smernica = 0 Then 'line and positive x-coordinate axis are parallel or point 1 and point 2 are equal

            If y1 < y2 Then
                angleofline = 90
            Else
                angleofline = 270
            End If

        ElseIf Double.IsNaN(smernica) Then 'NaN -> line and positive y-coordinate axis are parallel

            ' NaN means equal Y values, giving 0 when heading in +X and 180 otherwise.
            If x1 < x2 Then
                angleofline = 0
            Else
                angleofline = 180
            End If

        Else 'slope is calculated, there is atan

            ' Example: (0,0) to (-1,1) has slope -1 and a reference angle of 45, and falls in
            ' the 2nd quadrant, so the result is 135.
            Dim anglex As Double = Math.Abs(Math.Atan(smernica)) * (180 / Math.PI)

            If x1 < x2 Then
                If y1 < y2 Then '1st quadrant
                    angleofline = anglex
                Else '4th quadrant
                    angleofline = 360 - anglex
                End If
            Else
                If y1 < y2 Then '2nd quadrant
                    angleofline = 180 - anglex
                Else '3rd quadrant
                    angleofline = 180 + anglex
                End If

            End If

        End If

        Return angleofline

    End Function

    'calculate angle between three points, not oriented
    Friend Function GetAngleBetweenThreePoints(ByVal pa As sellaTia.TypeLib.unEdPoint, ByVal pb As sellaTia.TypeLib.unEdPoint, ByVal pc As sellaTia.TypeLib.unEdPoint) As Double
        'cosalpha = b^2 + c^2 - a^2 / 2*b*c

        'segment lengths
        Dim segab As Double = Math.Sqrt((pa.X - pb.X) ^ 2 + (pa.Y - pb.Y) ^ 2)
        Dim segbc As Double = Math.Sqrt((pc.X - pb.X) ^ 2 + (pc.Y - pb.Y) ^ 2)
        Dim segac As Double = Math.Sqrt((pa.X - pc.X) ^ 2 + (pa.Y - pc.Y) ^ 2)

        ' Computes the angle at pb by the law of cosines, from 0 to 180 degrees, rounded to
        ' 0.1. Example: pa(1,0), pb(0,0), pc(0,1) gives 90. If pb coincides with pa or pc, or
        ' rounding pushes the ratio past plus or minus 1, the result is NaN.
        Dim alpha As Double = Math.Acos(((segab ^ 2) + (segbc ^ 2) - (segac ^ 2)) / (2 * segab * segbc))

        Return Math.Round(alpha * (180 / Math.PI), 1)

    End Function

    'pa is start point of polyline corner
    'pb is point on vertex of polyline corner
    'pc is end point of polyline corner
    Friend Function GetAngleBetweenThreePoints_Oriented(ByVal pa As sellaTia.TypeLib.unEdPoint, ByVal pb As sellaTia.TypeLib.unEdPoint, ByVal pc As sellaTia.TypeLib.unEdPoint) As Double

        ' Averages the direction angles from pa to pb and from pc to pb, both in [0, 360).
        ' Example: pa(-1,0), pb(0,0), pc(0,1) give 0 and 270, so the result is 135.
        Dim angleAB As Double = AngleOfLine_Smernice(pa, pb)
        If angleAB < 0 Then angleAB = 360 + angleAB
        Dim angleCB As Double = AngleOfLine_Smernice(pc, pb)
        If angleCB < 0 Then angleCB = 360 + angleCB
        'angle is calculated as medium value of angleAB, angleCB
        Dim angle As Double = (angleAB + angleCB) / 2
        'vraciame uhol z osou x v smere AB-BC
        If angle < 0 Then angle = angle + 360
        If angle < 0 Then angle = angle + 360
        If angle > 360 Then angle = angle - 360
        If angle > 360 Then angle = angle - 360
        Return angle

    End Function


    'calculate new point on perpendicular line to line segment
    'p_line_from is point of prev vertex of line
    'p_on_line is point of line from we are starting to measure
    Public Function GetPointOnPerpendicularLine_old(ByVal p_line_from As sellaTia.TypeLib.unEdPoint, ByVal p_on_line As sellaTia.TypeLib.unEdPoint, ByVal distance As Double) As sellaTia.TypeLib.unEdPoint

        ' Offsets from p_on_line along the perpendicular by intersecting it with a circle of
        ' radius |distance| around p_on_line. A positive distance takes the root with the
        ' larger X and a negative one the smaller, whatever the segment's direction. Z of the
        ' result is always 0.
        Try

            'slope of line
            Dim slope As Double = SmernicePrimky(p_line_from, p_on_line)

            If slope = 0 Then 'line and x-coordinate axis Is parallel
                Return New sellaTia.TypeLib.unEdPoint(p_on_line.X + distance, p_on_line.Y, 0)
            End If

            If Double.IsNaN(slope) Then 'line and y-coordinate axis Is parallel, smernica = NaN
                Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y + distance, 0)
            End If

            'line equations to calculate points of intersection 
            'slope of perpendicular line
            Dim slope_perpendic As Double = -1 / slope
            'translation of perpendicular line
            Dim translation_perpendic As Double = p_on_line.Y - slope_perpendic * p_on_line.X
            'quadratic equation
            Dim a As Double = 1 + slope_perpendic ^ 2
            ' a, b and c come from substituting y = slope_perpendic * x +
            ' translation_perpendic into (x - X)^2 + (y - Y)^2 = distance^2, where X and Y are
            ' p_on_line.
            Dim b As Double = 2 * slope_perpendic * translation_perpendic - 2 * p_on_line.X - 2 * slope_perpendic * p_on_line.Y
            Dim c As Double = translation_perpendic ^ 2 - 2 * p_on_line.Y * translation_perpendic + p_on_line.X ^ 2 + p_on_line.Y ^ 2 - distance ^ 2
            'discriminant
            Dim d As Double = b ^ 2 - 4 * a * c

            Dim x As Double 'point of intersection X
            Dim y As Double 'point of intersection Y

            'there are 2 points of intersection of circle and line
            'calculate the first point of intersection

            If distance > 0 Then
                x = (-b + Math.Sqrt(d)) / (2 * a)
                y = slope_perpendic * x + translation_perpendic

                Return New sellaTia.TypeLib.unEdPoint(x, y, 0.0)

            End If

            'calculate the Second point of intersect

            Dim x2 As Double 'point of intersection X
            Dim y2 As Double 'point of intersection Y

            x2 = (-b - Math.Sqrt(d)) / (2 * a)
            y2 = slope_perpendic * x2 + translation_perpendic

            Return New sellaTia.TypeLib.unEdPoint(x2, y2, 0.0)

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnPerpendicularLine", ex, "")
        End Try

        Return Nothing

    End Function

    'calculate new point on perpendicular line to line segment
    'p_line_from is point of prev vertex of line
    'p_on_line is point of line from we are starting to measure
    'new code, without equation of line, atan and quadratic equation
    Public Function GetPointOnPerpendicularLine(ByVal p_line_from As sellaTia.TypeLib.unEdPoint, ByVal p_on_line As sellaTia.TypeLib.unEdPoint, ByVal distance As Double) As sellaTia.TypeLib.unEdPoint

        ' Moves |distance| perpendicular to the segment running from p_line_from to p_on_line,
        ' to the right for positive distances and to the left for negative ones. Z is kept
        ' from p_on_line. Example: (0,0) to (4,4) with distance sqrt(2) gives (5,3).
        Try

            If distance = 0 Then Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y, p_on_line.Z)

            'slope of line
            Dim slope As Double = SmernicePrimky(p_line_from, p_on_line)

            If slope = 0 Then 'line and x-coordinate axis Is parallel
                If p_line_from.Y < p_on_line.Y Then
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X + distance, p_on_line.Y, p_on_line.Z)
                Else
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X - distance, p_on_line.Y, p_on_line.Z)
                End If
            End If

            If Double.IsNaN(slope) Then 'line and y-coordinate axis Is parallel, smernica = NaN
                If p_line_from.X < p_on_line.X Then
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y - distance, p_on_line.Z)
                Else
                    Return New sellaTia.TypeLib.unEdPoint(p_on_line.X, p_on_line.Y + distance, p_on_line.Z)
                End If
            End If

            Dim angle As Double = Math.Atan(-1 / slope)
            Dim delta_x As Double = distance * Math.Cos(angle)
            Dim delta_y As Double = distance * Math.Sin(angle)

            ' The subtracted candidate is tried first. If it lands on the wrong side for the
            ' sign of distance, it is mirrored to the added one.
            Dim pp As New sellaTia.TypeLib.unEdPoint(p_on_line.X - delta_x, p_on_line.Y - delta_y, p_on_line.Z)

            Dim direction_index = DirectionOfPointFromLineSegment(p_line_from, p_on_line, pp)

            If (distance > 0 AndAlso direction_index = -1) OrElse (distance < 0 AndAlso direction_index = 1) Then
                pp.X = p_on_line.X + delta_x
                pp.Y = p_on_line.Y + delta_y
            End If

            Return pp

        Catch ex As Exception
            Call GlobalWriteError("unEdImportMath:GetPointOnPerpendicularLine", ex, "")
        End Try

        Return Nothing

    End Function


    'this function returns:
    '-1 - if point C is to the left of vector AB
    '1 - if point C is to the right of vector AB
    '0 - if point C is on line given by Vector AB
    Public Function DirectionOfPointFromLineSegment(ByVal A As sellaTia.TypeLib.unEdPoint, ByVal B As sellaTia.TypeLib.unEdPoint, ByVal P As sellaTia.TypeLib.unEdPoint) As Integer

        ' Uses the sign of the 2D cross product of AB and AP with no tolerance, so only an
        ' exact zero counts as on the line. In a Y-up system, A(0,0), B(1,0), P(0,1) gives V =
        ' 1, so the result is -1 (left).
        Dim M As New sellaTia.TypeLib.unEdPoint(B.X - A.X, B.Y - A.Y, B.Z) 'slope of line given by vector AB 
        Dim N As New sellaTia.TypeLib.unEdPoint(P.X - A.X, P.Y - A.Y, P.Z) 'slope of line given by vector AP

        Dim V = M.X * N.Y - M.Y * N.X ' 2D checked point, V is z value of vectorial product of vector M, N

        If V > 0 Then
            Return -1
        Else
            If V < 0 Then
                Return 1
            Else
                Return 0
            End If
        End If

    End Function


    'Arc(CenterPoint As PointF, Width As Single, Height As Single, StartAngle As Single, SweepAngle As Single)
    ' !! Degree measures are clockwise from the x-axis. !! Important
    Friend Sub GetPointsOf_ARC(ByVal cx As Double, ByVal cy As Double,
                                       ByVal width As Double,
                                       ByVal height As Double,
                                       ByVal angle_start As Double,
                                       ByVal angle_end As Double,
                                       ByRef sVertexes As List(Of sellaTia.TypeLib.unEdPoint),
                                       Optional ByVal point_count As Integer = 0,
                                       Optional ByVal is_anticlockwise As Boolean = True)

        ' Angles are in degrees. An anticlockwise sweep wraps past 360; for example, start 300
        ' and end 30 give a sweep of 90.
        Dim segment_angle As Double = 0
        If is_anticlockwise Then
            If angle_start > angle_end Then
                segment_angle = (360 - angle_start) + angle_end
            Else
                segment_angle = angle_end - angle_start
            End If
        Else
            If angle_start > angle_end Then
                segment_angle = angle_end - angle_start
            Else
                segment_angle = angle_end - angle_start - 360
            End If
        End If

        ' Approximates the arc length as pi * (width + height) times the swept fraction. For
        ' radius 10 and a 90 degree sweep this is about 15.7.
        Dim arc_seg_length As Double = Math.Abs(Math.PI * (width + height) * (segment_angle / 360))

        ' A point_count below 3 is replaced by about one step per 5 units of arc length, with
        ' at least 4. For 15.7, CInt(3.14) = 3, which is raised to 4.
        If point_count < 3 Then
            point_count = CInt(arc_seg_length / 5)
            If point_count < 4 Then point_count = 4
        End If

        Dim dAngle As Double = segment_angle / point_count

        ' sVertexes must be an existing list, and its contents are replaced. The loop yields
        ' point_count + 1 vertices with both ends included and Z 0.
        sVertexes.Clear()

        Dim x As Double
        Dim y As Double
        For i = 0 To point_count

            segment_angle = angle_start + (i * dAngle)

            ' Keeps each angle in [0, 360) before it is converted to radians.
            If segment_angle >= 360 Then segment_angle = segment_angle - 360
            If segment_angle < 0 Then segment_angle = 360 + segment_angle

            x = width * Math.Cos(segment_angle * Math.PI / 180)
            y = height * Math.Sin(segment_angle * Math.PI / 180)

            sVertexes.Add(New sellaTia.TypeLib.unEdPoint(cx + x, cy + y, 0.0))

        Next

    End Sub

    'center of circle is p_center; then start point p_from, then end point p_to
    'draw anticlockwise arc between p_from - p_to
    Friend Sub ArcOfCirclePartAngleByThreePoints(ByVal p_from As sellaTia.TypeLib.unEdPoint,
                                                 ByVal p_center As sellaTia.TypeLib.unEdPoint,
                                                 ByVal p_to As sellaTia.TypeLib.unEdPoint,
                                                 ByRef arc_vertexes As List(Of sellaTia.TypeLib.unEdPoint),
                                                 Optional ByVal point_count As Integer = 0,
                                                 Optional ByVal is_anticlockwise As Boolean = True)

        ' Does nothing, leaving arc_vertexes unchanged, when p_from and p_to coincide. The
        ' radius comes from p_to, so p_from only sets the start angle.
        If PointToPointDistance(p_from, p_to) > 0 Then

            'angle in degree from start coordinate vertex to center coordinate vertex
            Dim angle_s_e As Double = AngleOfLine_Smernice(p_center.X, p_center.Y, p_from.X, p_from.Y)

            'angle in degree from center coordinate vertex to end coordinate vertex
            Dim angle_e_s As Double = AngleOfLine_Smernice(p_center.X, p_center.Y, p_to.X, p_to.Y)

            'radius
            Dim radius As Double = PointToPointDistance(p_center, p_to)

            GetPointsOf_ARC(p_center.X, p_center.Y, radius, radius, angle_s_e, angle_e_s, arc_vertexes, point_count, is_anticlockwise)

        End If

    End Sub


    'EXAMPLE OF USING: SPLINE.GetPointsOf_SPLINE(poleXY, SplineXY)
    'poleXY is normal polyline wih three and more vertexes
    'SplineXY is result of spline generator (according to poleXY)
    Public Sub GetPointsOf_SPLINE(ByVal polyline As List(Of sellaTia.TypeLib.unEdPoint), ByRef curve As List(Of sellaTia.TypeLib.unEdPoint))

        ' Samples the curve in X steps of 1 starting from each knot's X. The end of an
        ' interval is sampled only when its X width is a whole number, and an interval where X
        ' decreases yields no points. Sample Z is 0. polyline must hold at least one point;
        ' with two points the result is the straight segment. curve is replaced by a new list.
        Dim P() As Double = {}
        Dim u() As Double = {}

        SetParametersOfCubicSpline(P, u, polyline)

        curve = New List(Of sellaTia.TypeLib.unEdPoint)

        curve.Add(New sellaTia.TypeLib.unEdPoint(polyline(0)))

        For i = 0 To polyline.Count - 2
            For v = polyline(i).X To polyline(i + 1).X
                Dim p_y As Double = getCubicSplineCurvePoint(i, v, polyline, P, u)
                curve.Add(New sellaTia.TypeLib.unEdPoint(v, p_y, 0))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Solves for the second derivatives P of a natural cubic spline through the points. u
    ''' holds the X width of each interval, e the diagonal and d the right-hand side of the
    ''' tridiagonal system. X is expected to increase along the list.
    ''' </summary>
    Private Sub SetParametersOfCubicSpline(ByRef P() As Double, ByRef u() As Double, ByVal PoleXY As List(Of sellaTia.TypeLib.unEdPoint))

        Dim cnt As Integer = PoleXY.Count - 1
        Dim e(cnt) As Double
        Dim d(cnt) As Double

        P = New Double(cnt) {}
        u = New Double(cnt) {}

        For i = 1 To cnt - 1
            e(i) = 2 * (PoleXY(i + 1).X - PoleXY(i - 1).X)
        Next

        For i = 0 To cnt - 1
            u(i) = PoleXY(i + 1).X - PoleXY(i).X
            ' A zero-width interval is widened to 0.001 so the divisions below stay finite;
            ' the curve is then very steep there instead of failing.
            If u(i) = 0 Then
                u(i) = 0.001
            End If
        Next

        For i = 1 To cnt - 1
            d(i) = 6 * (((PoleXY(i + 1).Y - PoleXY(i).Y) / u(i)) - ((PoleXY(i).Y - PoleXY(i - 1).Y) / u(i - 1)))
        Next

        ' Forward elimination of the tridiagonal system. With strictly increasing X every e
        ' stays positive, so the divisions are defined.
        For i = 1 To cnt - 2
            d(i + 1) = d(i + 1) - (d(i) * u(i)) / e(i)
            e(i + 1) = e(i + 1) - (u(i) * u(i)) / e(i)
        Next

        ' Natural end conditions give zero curvature at both ends. P(cnt) is already zero from
        ' the allocation when the back substitution reads it on its first step.
        P(0) = 0
        ' Back substitution runs from the last inner knot down to the first.
        For i = cnt - 1 To 1 Step -1
            P(i) = (d(i) - u(i) * P(i + 1)) / e(i)
        Next
        P(cnt) = 0

    End Sub

    ''' <summary>
    ''' Evaluates the spline at X = v on interval i. t runs from 0 at knot i to 1 at knot i + 1,
    ''' and the curvature term vanishes at both ends, so the curve passes through every knot.
    ''' </summary>
    Private Function getCubicSplineCurvePoint(ByVal i As Integer, ByVal v As Double, ByVal PoleXY As List(Of sellaTia.TypeLib.unEdPoint), ByVal P() As Double, ByVal u() As Double) As Double

        Dim t As Double
        t = (v - PoleXY(i).X) / u(i)
        Return t * PoleXY(i + 1).Y + (1 - t) * PoleXY(i).Y + u(i) * u(i) * (ForCubicSpline(t) * P(i + 1) + ForCubicSpline(1 - t) * P(i)) / 6

    End Function

    ''' <summary>
    ''' Computes t^3 - t, which is zero at t = 0 and at t = 1.
    ''' </summary>
    Private Function ForCubicSpline(ByVal X As Double) As Double
        Return (X * X * X - X)
    End Function


#End Region

End Module
