' Plane geometry for the style drawing: slopes, angles, distances, walking a polyline by length,
' segment intersection with Z interpolation, rotating an offset about a point, and offsetting a
' polyline to one side. Integer System.Drawing.Point inputs are processed in Double and rounded
' back with CInt, while unEdPoint carries Double X, Y and Z. The slope helper returns 0 for
' vertical and NaN for horizontal lines, and both the angle routine and the segment offset branch
' on those two values, so they must change together. Offsetting runs from the array OffsetPolyLine
' through the list overload to Inner_OffsetPolyLine, which offsets each segment and joins
' neighbours at their intersection or with an arc. Many routines catch exceptions, pass them to
' GlobalWriteError and fall back to a default result instead of throwing.
Imports System.Drawing
Imports sellaTia.TypeLib

' The point-array helpers of the main program's unEdMath that the style drawing calls (Style cannot
' reference the main program).
Module unEdMath
    ''' <summary>
    ''' Slope of the line from a to b using only X and Y; callers test for the 0 and NaN special
    ''' values described in Inner_SmernicePrimky.
    ''' </summary>
    Public Function SmernicePrimky(a As unEdPoint, b As unEdPoint) As Double
        Return Inner_SmernicePrimky(a.X, a.Y, b.X, b.Y)
    End Function
    ''' <summary>
    ''' Returns dy/dx for a slanted line, but NaN when the line is horizontal (dy = 0) and 0 when it
    ''' is vertical or both points coincide (dx = 0), so a slanted line never yields 0 and the two
    ''' special values mark the axis-parallel cases. Example: (0,0)-(4,0) gives NaN, (0,0)-(0,4)
    ''' gives 0, (0,0)-(2,4) gives 2.
    ''' </summary>
    Private Function Inner_SmernicePrimky(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim SP As Double = 0.0
        If x2 - x1 <> 0.0 Then
            If y2 - y1 <> 0.0 Then
                SP = (y2 - y1) / (x2 - x1)
            Else
                SP = Double.NaN
            End If
        Else
            SP = 0.0
        End If
        Return SP
    End Function
    ''' <summary>
    ''' Euclidean distance; Z enters only when Use3D is set, so FillPointZValue measures along the
    ''' plan view. Example: (0,0,0) to (3,4,12) is 5, or 13 with Use3D.
    ''' </summary>
    Public Function PointToPointDistance(p1 As unEdPoint, p2 As unEdPoint, Optional Use3D As Boolean = False) As Double
        Dim D As Double = Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2)
        If Use3D Then
            D += Math.Pow(p1.Z - p2.Z, 2)
        End If
        Return Math.Sqrt(D)
    End Function
    ''' <summary>
    ''' Plan distance for integer screen points, used by the polyline walking and length routines.
    ''' </summary>
    Public Function PointToPointDistance(p1 As Point, p2 As Point) As Double
        Return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function
    ''' <summary>
    ''' Returns the point at the given distance along the polyline and sets segment_index to the
    ''' segment it lies on. With IsDistanceRelativeAddressInPercents, the default, distance is a
    ''' percentage of the total length. Empty input, negative distance, a zero-length polyline, a
    ''' distance past the end or an exception all give Point (0,0) with segment_index 0. Example:
    ''' points (0,0),(10,0),(10,10) at 75% give length 20 and distance 15; segment 0 is too short, 5
    ''' remains, and segment 1 yields (10,5).
    ''' </summary>
    Public Function PointOnPolylineFromDistance(array_of_points As Point(), distance As Double, ByRef segment_index As Integer, Optional IsDistanceRelativeAddressInPercents As Boolean = True) As Point
        Try
            If array_of_points.Count > 0 AndAlso distance >= 0 Then
                ' Distance 0 maps to the first vertex before any length is computed, so a
                ' single-point array still returns its point here.
                If distance = 0 Then
                    segment_index = 0
                    Return New Point(array_of_points(0).X, array_of_points(0).Y)
                Else
                    Dim list_length As Double = LengthOfPolyline(array_of_points)
                    If IsDistanceRelativeAddressInPercents Then
                        'adjust distance from % to length units
                        distance *= list_length / 100
                    End If
                    If list_length > 0 AndAlso list_length >= distance Then
                        Dim index As Integer = array_of_points.Count - 1
                        ' Distances within 0.01 of the total length snap to the last vertex and
                        ' report the last segment (Count - 2), so floating-point residue from
                        ' summing segment lengths cannot push the remaining distance just past the
                        ' final segment.
                        If list_length - distance < 0.01 Then
                            segment_index = index - 1
                            Return New Point(array_of_points(index).X, array_of_points(index).Y)
                        Else
                            index -= 1
                            Dim d As Double = distance
                            Dim p_on As New Point()
                            ' Walks the segments in order, carrying the remaining distance in d;
                            ' index now names the last segment start, so i + 1 stays inside the
                            ' array.
                            For i As Integer = 0 To index
                                p_on = PointOnLineSegmentByDistance(array_of_points(i), array_of_points(i + 1), d)
                                ' A (0,0) result is read as the distance lying beyond this
                                ' segment, so its length is subtracted and the next segment is
                                ' tried.
                                If p_on.X = 0 AndAlso p_on.Y = 0 Then
                                    d -= PointToPointDistance(array_of_points(i), array_of_points(i + 1))
                                Else
                                    segment_index = i
                                    Return p_on
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointOnPolylineFromDistance", ex)
        End Try

        ' Shared fallback for every path that did not return above.
        segment_index = 0
        Return New Point()
    End Function
    ''' <summary>
    ''' Returns the point distance units from start_point toward end_point, coordinates rounded by
    ''' CInt. A zero-length segment, a negative distance or one longer than the segment gives (0,0),
    ''' which PointOnPolylineFromDistance uses to move on to the next segment. Example: (0,0)-(0,10)
    ''' with distance 4 gives the unit vector (0,1) and the point (0,4).
    ''' </summary>
    Public Function PointOnLineSegmentByDistance(start_point As Point, end_point As Point, ByVal distance As Double) As Point
        Try
            Dim L As Double = PointToPointDistance(start_point, end_point)
            If L > 0 AndAlso distance >= 0 AndAlso L >= distance Then
                ' The exact ends are returned directly, so they carry no rounding from the
                ' unit-vector step.
                If distance = 0 Then
                    Return New Point(start_point.X, start_point.Y)
                ElseIf distance = L Then
                    Return New Point(end_point.X, end_point.Y)
                Else
                    Dim dX As Double = end_point.X - start_point.X
                    Dim dY As Double = end_point.Y - start_point.Y
                    Dim Nx As Double = dX / L
                    Dim Ny As Double = dY / L
                    Return New Point(CInt(start_point.X + Nx * distance), CInt(start_point.Y + Ny * distance))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointOnLineSegmentByDistance", ex)
        End Try

        Return New Point
    End Function
    Friend Function FillPointZValue(Line0 As unEdPoint, Line1 As unEdPoint, ByRef point_on_line As unEdPoint) As Boolean
        FillPointZValue = False
        If Line0.Z <> 0 AndAlso Line1.Z <> 0 Then
            Dim DelkaUsecky As Double = PointToPointDistance(Line0, Line1)
            Dim DelkaLinie As Double = PointToPointDistance(Line0, point_on_line)
            point_on_line.Z = LinearInterpolation(0, Line0.Z, DelkaUsecky, Line1.Z, DelkaLinie)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Evaluates the straight line through (x1,y1) and (x2,y2) at x = dx, extrapolating when dx
    ''' lies outside x1..x2. When x1 = x2 the slope is undefined and the mean of y1 and y2 is
    ''' returned, which is what FillPointZValue gets for a zero-length line.
    ''' </summary>
    Friend Function LinearInterpolation(x1 As Double, y1 As Double, x2 As Double, y2 As Double, dx As Double) As Double
        Dim pp As Double = 0.0
        If (x2 - x1) <> 0.0 Then
            pp = (((y2 - y1) / (x2 - x1)) * (dx - x1)) + y1
        Else
            pp = ((y1 + y2) / 2.0)
        End If
        Return pp
    End Function
    ''' <summary>
    ''' Angle in degrees of the segment from AB(StartIndex) to AB(StartIndex + 1). StartIndex must
    ''' leave a following point; at the last index the access to StartIndex + 1 throws, and the
    ''' exception is logged and 0 returned. Without IsForFont the direction runs from the first
    ''' point to the second, 0 to 360; with IsForFont the angle comes from Inner_AngleOfLine.
    ''' </summary>
    Public Function AngleOfLine(ByVal AB As Point(), ByVal StartIndex As Integer, Optional ByVal IsForFont As Boolean = False) As Double
        AngleOfLine = 0.0
        Try
            If StartIndex < AB.Length Then
                If IsForFont Then
                    ' CInt(True) is -1 in Visual Basic; Inner_AngleOfLine only compares the flag
                    ' with 0, so any non-zero value selects the font branches.
                    AngleOfLine = Inner_AngleOfLine(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y, CInt(IsForFont))
                Else
                    AngleOfLine = Inner_AngleOfLine_Smernice(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:AngleOfLine", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns degrees. With IsForFont = 0 the angle is that of the vector from (x2,y2) to (x1,y1),
    ''' the reverse of Inner_AngleOfLine_Smernice, in 0 to 360. With a non-zero IsForFont, segments
    ''' whose first point lies left of the second take the opposite direction, so the result always
    ''' points toward larger or equal x: 0 to 90 or above 270, with vertical lines giving 90 either
    ''' way. Example: (0,0) to (10,10) gives 225, or 45 for a font.
    ''' </summary>
    Private Function Inner_AngleOfLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal IsForFont As Integer = 0) As Double
        Dim a As Double = 0.0
        Try
            Dim tolerance As Double = 0.001
            Dim deltaX As Double = Math.Abs(x1 - x2)
            Dim deltaY As Double = Math.Abs(y1 - y2)
            If x1 > x2 Then
                If y1 > y2 Then
                    a = Math.Atan(deltaY / deltaX)
                Else
                    If Math.Abs(y1 - y2) < tolerance Then
                        a = 0.0
                    Else
                        a = (2 * Math.PI) - Math.Atan(deltaY / deltaX)
                    End If
                End If
            Else
                ' Reached only when x1 <= x2; an x difference under the tolerance is treated as a
                ' vertical line, and points equal in both coordinates give 0.
                If Math.Abs(x1 - x2) < tolerance Then
                    If y1 > y2 Then
                        a = (Math.PI / 2)
                    ElseIf Math.Abs(y1 - y2) < tolerance Then
                        a = 0.0
                    Else
                        If IsForFont = 0 Then
                            a = (3 * Math.PI) / 2
                        Else
                            a = (Math.PI / 2)
                        End If
                    End If
                Else
                    If y1 > y2 Then
                        If IsForFont = 0 Then
                            a = (Math.PI) - Math.Atan(deltaY / deltaX)
                        Else '<-- horny lav(for Font)
                            a = (2 * Math.PI) - Math.Atan(deltaY / deltaX)
                        End If
                    ElseIf Math.Abs(y1 - y2) < tolerance Then
                        If IsForFont = 0 Then
                            a = Math.PI
                        Else
                            a = 0.0
                        End If
                    Else
                        If IsForFont = 0 Then
                            a = Math.PI + Math.Atan(deltaY / deltaX)
                        Else '<-- dolny lav(for Font)
                            a = Math.Atan(deltaY / deltaX)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_AngleOfLine", ex)
        End Try
        ' The radian result is converted to degrees on the way out, including the 0 fallback after
        ' an exception.
        Return (a * (180 / Math.PI))
    End Function
    '_______________________________________________11.02.2011
    Private Function Inner_AngleOfLine_Smernice(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        ' Angle in degrees of the direction from (x1,y1) to (x2,y2): 0 toward +x, 90 toward +y, up
        ' to below 360, derived from the slope's special values rather than Atan2. Coincident
        ' points get slope 0 and fall into the 270 branch. Example: (0,0) to (-3,3) has slope -1,
        ' giving 45 from the arctangent and 180 - 45 = 135 in the upper left quadrant.
        Dim uhol As Double = 0.0
        Try
            Dim smernica As Double = Inner_SmernicePrimky(x1, y1, x2, y2)

            'zistime o ktory kvadrant ide - o hornu alebo dolnu polrovinu
            If smernica = 0.0 Then
                'smernica je 0 teda primka je paralelna s osou x, teraz zistim ci leze v hornej alebo dolnej polrovine
                If y1 < y2 Then
                    uhol = 90.0
                Else
                    uhol = 270.0
                End If
            ElseIf Double.IsNaN(smernica) Then
                'smenica = infinity, primka je kolma a jedine co som zistil je jej smer, na to v ktorej polrovine lezim
                If x1 < x2 Then
                    uhol = 0.0
                Else
                    uhol = 180
                End If
            Else
                'smernica primky nieje ani 0 ani infinity, moze byt temer lubovolna
                'vypocitam smenicu pre aku chcem dosiahnut, x1<x2 y1<y2  - 90sm
                Dim uhol_smernice As Double = ((Math.Abs(Math.Atan(smernica))) * (180 / Math.PI))
                'teraz opravim rozptyly
                If x1 < x2 Then
                    'pravy kvadrant - 1.kvadrant
                    If y1 < y2 Then
                        'horny pravy kvadrant - 0.kvadrant
                        uhol = uhol_smernice
                    Else
                        'dolny pravy kvadrant - 3.kvadrant
                        uhol = 360 - uhol_smernice
                    End If
                Else
                    'lavy kvadrant 
                    If y1 < y2 Then
                        'horny lavy kvadrant 1.kvadrant
                        uhol = 180 - uhol_smernice
                    Else
                        'dolny lavy kvadrant - 2.kvadrant
                        uhol = 180 + uhol_smernice
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_AngleOfLine_Smernice", ex)
        End Try
        Return uhol
    End Function
    ''' <summary>
    ''' Sum of the plan lengths of consecutive segments; fewer than two points give 0, and a Nothing
    ''' array raises an exception that is logged, also leaving 0.
    ''' </summary>
    Public Function LengthOfPolyline(ByVal arrPoints As Point()) As Double
        LengthOfPolyline = 0.0
        Try
            Dim actual_distance As Double = 0.0
            If arrPoints.Length > 1 Then
                For i As Integer = 0 To arrPoints.Length - 2
                    actual_distance = PointToPointDistance(arrPoints(i), arrPoints(i + 1))
                    LengthOfPolyline += actual_distance
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:LengthOfPolyline", ex)
        End Try
    End Function
    ''' <summary>
    ''' Intersects the lines through A0-A1 and B0-B1 in plan. On success intersect_point gets the
    ''' rounded X and Y, and its Z is interpolated along line A when both A ends have a non-zero Z,
    ''' otherwise along line B; if neither line has heights, Z keeps the caller's value. On failure
    ''' intersect_point is not changed.
    ''' </summary>
    Public Function IntersectionOfTwoLines(ByVal LineA0 As unEdPoint, LineA1 As unEdPoint, LineB0 As unEdPoint, LineB1 As unEdPoint, ByRef intersect_point As unEdPoint, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        IntersectionOfTwoLines = False
        Dim intersectx As Double, intersecty As Double
        Try
            IntersectionOfTwoLines = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, intersectx, intersecty, including_vertexes, is_line_segment)
            If IntersectionOfTwoLines Then
                intersect_point.X = intersectx
                intersect_point.Y = intersecty
                If Not FillPointZValue(LineA0, LineA1, intersect_point) Then
                    FillPointZValue(LineB0, LineB1, intersect_point)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:unEdPoint", ex)
        End Try
    End Function
    'start1x=sL1_X1   start1y=sL1_Y1  end1x=sL1_X2  end1y=sL1_Y2  start2x=sL2_X1  start2y=sL2_Y1  end2x=sL2_X2  end2y=sL2_Y2
    Private Function Inner_IntersectionOfTwoLines(ByVal start1x As Double, ByVal start1y As Double, ByVal end1x As Double, ByVal end1y As Double, ByVal start2x As Double, ByVal start2y As Double, ByVal end2x As Double, ByVal end2y As Double, ByRef intersectx As Double, ByRef intersecty As Double, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        Inner_IntersectionOfTwoLines = False
        'intersection X of y1
        Try
            ' Na is the cross product of the two direction vectors; 0 means parallel, collinear or
            ' zero-length lines, which have no single intersection, and the ByRef outputs stay
            ' unchanged.
            Dim Na As Double = (end1x - start1x) * (end2y - start2y) - (end1y - start1y) * (end2x - start2x)
            If Na = 0 Then Return False

            Dim Ua As Double = ((start1y - start2y) * (end2x - start2x) - (start1x - start2x) * (end2y - start2y)) / Na
            Dim Ub As Double = ((start1y - start2y) * (end1x - start1x) - (start1x - start2x) * (end1y - start1y)) / Na

            ' Coordinates are rounded to three decimals and written before the range test, so they
            ' hold the line intersection even when the function returns False.
            intersectx = Math.Round(start1x + Ua * (end1x - start1x), 3)
            intersecty = Math.Round(start1y + Ua * (end1y - start1y), 3)

            ' Infinite lines: any non-parallel pair intersects.
            If Not is_line_segment Then
                Inner_IntersectionOfTwoLines = True
            Else
                ' With including_vertexes the closed range 0..1 accepts a crossing at a segment
                ' end; otherwise only interior crossings count.
                If including_vertexes Then
                    If Not (Ua < 0) AndAlso Not (Ua > 1) AndAlso Not (Ub < 0) AndAlso Not (Ub > 1) Then
                        Inner_IntersectionOfTwoLines = True
                    End If
                Else
                    If 0 < Ua AndAlso Ua < 1 AndAlso 0 < Ub AndAlso Ub < 1 Then
                        Inner_IntersectionOfTwoLines = True
                    End If

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_IntersectionOfTwoLines", ex)
        End Try
        Return Inner_IntersectionOfTwoLines
    End Function
    ''' <summary>
    ''' Rotates offset by vector_angle, in radians and counter-clockwise for an upward y axis, and
    ''' adds it to origin, rounding by CInt. AngleOfLine returns degrees, while this angle is added
    ''' to a value in radians. Example: offset (3,4) with angle π/2 becomes (-4,3).
    ''' </summary>
    Public Function ShiftPointOverAndAlongVector(origin As Point, offset As Point, vector_angle As Double) As Point
        Dim result_point As New Point()
        ' Seeding the outputs with the origin means an exception in the inner routine leaves the
        ' point unmoved.
        Dim shiftedx As Double = origin.X
        Dim shiftedY As Double = origin.Y
        Inner_ShiftPointOverAndAlongVector(origin.X, origin.Y, offset.X, offset.Y, vector_angle, shiftedx, shiftedY)
        result_point.X = CInt(shiftedx)
        result_point.Y = CInt(shiftedY)
        Return result_point
    End Function
    ''' <summary>
    ''' Converts the offset to polar form, length r and angle z, adds vector_angle to z and converts
    ''' back. Offsets on an axis get their angle set directly; a zero offset leaves z = 0 and r = 0,
    ''' so the origin comes back unchanged.
    ''' </summary>
    Public Sub Inner_ShiftPointOverAndAlongVector(origX As Double, origY As Double, offX As Single, offY As Single, vector_angle As Double, ByRef shiftedX As Double, ByRef shiftedY As Double)
        Try
            Dim r As Double = Math.Sqrt(Math.Pow(offX, 2) + Math.Pow(offY, 2))
            Dim z As Double = 0.0
            If offX = 0 Then
                If offY > 0 Then
                    z = 90
                ElseIf offY < 0 Then
                    z = 270
                End If
            ElseIf offY = 0 Then
                If offX > 0 Then
                    z = 0
                ElseIf offX < 0 Then
                    z = 180
                End If
            Else
                ' Atan2 returns radians in -π..π; the conversion to degrees here is undone on the
                ' next step, so z is in radians from then on.
                z = (180 * Math.Atan2(offY, offX)) / Math.PI
            End If

            z = (z * Math.PI) / 180
            Dim uhol As Double = (z + vector_angle) '1 PI = 180 stupnov
            Dim posunX As Double = r * Math.Cos(uhol)
            Dim posunY As Double = r * Math.Sin(uhol)
            shiftedX = origX + posunX
            shiftedY = origY + posunY
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_ShiftPointAlongVectorOverAndAlogVector", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Offsets the polyline in place by offset units to one side. A negative offset reverses the
    ''' vertex order, offsets by the absolute value and reverses the result back, which moves the
    ''' line to the other side while keeping the original order. With fewer than two vertices the
    ''' array is left as it was.
    ''' </summary>
    Public Sub OffsetPolyLine(ByRef arr_vertex() As Point, ByVal offset As Single) '<---rozsireni pnk3 od pnk2 a od pnk1 o value AxisSeparation
        Try
            If arr_vertex.Length > 1 Then
                Dim temp_list As New List(Of Point)(arr_vertex)
                If offset < 0 Then temp_list.Reverse()
                Dim temp_list_out As List(Of Point) = Nothing
                OffsetPolyLine(temp_list, Math.Abs(offset), temp_list_out)
                If temp_list_out IsNot Nothing Then
                    If offset < 0 Then temp_list_out.Reverse()
                    arr_vertex = temp_list_out.ToArray
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:OffsetPolyLine", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Converts the integer points to unEdPoint with X and Y only, offsets them in Double and
    ''' rounds the output back with CInt. offset_vertexes is assigned only when the inner routine
    ''' produced a list, so with fewer than two input points the caller's value is kept.
    ''' </summary>
    Public Sub OffsetPolyLine(vertexes As List(Of Point), offset As Double, ByRef offset_vertexes As List(Of Point))
        Try
            Dim vertexes_double As New List(Of unEdPoint)
            For i As Integer = 0 To vertexes.Count - 1
                Dim new_point As New unEdPoint()
                new_point.X = vertexes(i).X : new_point.Y = vertexes(i).Y
                vertexes_double.Add(new_point)
            Next
            Dim offset_vertexes_double As List(Of unEdPoint) = Nothing
            Inner_OffsetPolyLine(vertexes_double, offset, offset_vertexes_double)
            If offset_vertexes_double IsNot Nothing Then
                offset_vertexes = New List(Of Point)
                For i As Integer = 0 To offset_vertexes_double.Count - 1
                    Dim p_int As New Point()
                    p_int.X = CInt(offset_vertexes_double(i).X)
                    p_int.Y = CInt(offset_vertexes_double(i).Y)
                    offset_vertexes.Add(p_int)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:OffsetPolyLine", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Offsets each non-zero-length segment with Inner_OffsetLineSegment, storing start/end pairs
    ''' in offset_lines, then joins neighbouring pairs. Where two offset segments cross, on the
    ''' inner side of a turn, their intersection becomes the vertex; where they leave a gap, on the
    ''' outer side, a 7-point arc around the original shared vertex fills it. Example:
    ''' (0,0),(10,0),(10,10) with offset 2 give (0,-2)-(10,-2) and (12,0)-(12,10), which do not
    ''' meet, so the output is (0,-2), the arc points for (10,-2) to (12,0) around (10,0), then
    ''' (12,10).
    ''' </summary>
    Private Sub Inner_OffsetPolyLine(vertexes As List(Of unEdPoint), offset As Double, ByRef offset_vertexes As List(Of unEdPoint))
        Try
            offset = Math.Abs(offset)
            ' Two vertices need no joining and are offset directly into a two-point list.
            If vertexes.Count = 2 Then
                offset_vertexes = New List(Of unEdPoint)
                offset_vertexes.Add(New unEdPoint())
                offset_vertexes.Add(New unEdPoint())
                Inner_OffsetLineSegment(vertexes(0), vertexes(1), offset, offset_vertexes(0), offset_vertexes(1))
            ElseIf vertexes.Count > 2 Then
                Dim offset_lines As New List(Of unEdPoint)
                Dim counter As Integer = vertexes.Count - 2
                Dim pnk_cp As unEdPoint
                For i As Integer = 0 To counter
                    ' Zero-length segments are skipped because they have no direction to offset
                    ' along.
                    If PointToPointDistance(vertexes(i), vertexes(i + 1)) > 0.0 Then
                        Dim offset_p_from As New unEdPoint()
                        Dim offet_p_to As New unEdPoint()
                        Inner_OffsetLineSegment(vertexes(i), vertexes(i + 1), offset, offset_p_from, offet_p_to)
                        offset_lines.Add(offset_p_from)
                        offset_lines.Add(offet_p_to)
                    End If
                Next

                offset_vertexes = New List(Of unEdPoint)
                pnk_cp = New unEdPoint()
                ' Pairs i..i+1 and i+2..i+3 are compared, so the loop runs while a following pair
                ' exists, and i = counter is the last join.
                counter = offset_lines.Count - 4
                Dim stred_pos As Integer = 0
                For i As Integer = 0 To counter Step 2
                    If i = 0 Then
                        offset_vertexes.Add(offset_lines(i))
                    End If
                    ' The test is made on the offset segments themselves, ends included, so only a
                    ' crossing inside both segments replaces the corner.
                    If IntersectionOfTwoLines(offset_lines(i), offset_lines(i + 1), offset_lines(i + 2), offset_lines(i + 3), pnk_cp, True, True) Then
                        offset_vertexes.Add(New unEdPoint(pnk_cp))
                    Else
                        ' Pair i belongs to segment i/2, so (i + 2)/2 is the index of the original
                        ' vertex shared with the next segment; the arc is centred there, and its
                        ' radius, measured to the next offset start, equals the offset.
                        stred_pos = CInt(((i + 1) + 1) / 2)
                        Dim cesty_polygon As List(Of unEdPoint) = Nothing
                        ArcOfCirclePartAngleByThreePoints(offset_lines(i + 1), vertexes(stred_pos), offset_lines(i + 2), cesty_polygon, 7)
                        If cesty_polygon IsNot Nothing AndAlso cesty_polygon.Count > 0 Then
                            For ii As Integer = 0 To cesty_polygon.Count - 1
                                offset_vertexes.Add(cesty_polygon(ii))
                            Next
                        End If
                    End If
                    ' After the last join, the end of the final offset segment closes the list.
                    If i = counter Then
                        offset_vertexes.Add(offset_lines(i + 3))
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_OffsetPolyLine", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves both ends by offset to the right of the direction p_from to p_to when y grows upward,
    ''' that is by offset·(dy, -dx)/length; the three branches follow the 0/NaN slope values of
    ''' SmernicePrimky. Example: offset 2 turns (0,0)-(10,0) into (0,-2)-(10,-2) and (0,0)-(0,10)
    ''' into (2,0)-(2,10).
    ''' </summary>
    Private Sub Inner_OffsetLineSegment(p_from As unEdPoint, p_to As unEdPoint, offset As Double, ByRef po_from As unEdPoint, ByRef po_to As unEdPoint)
        Try
            offset = Math.Abs(offset)
            Dim SM As Double = SmernicePrimky(p_from, p_to)
            If SM = 0 Then
                po_from.Y = p_from.Y : po_to.Y = p_to.Y
                If p_from.Y < p_to.Y Then
                    po_from.X = p_from.X + offset
                    po_to.X = p_to.X + offset
                Else
                    po_from.X = p_from.X - offset
                    po_to.X = p_to.X - offset
                End If
            ElseIf Double.IsNaN(SM) Then
                po_from.X = p_from.X : po_to.X = p_to.X
                If p_from.X < p_to.X Then
                    po_from.Y = p_from.Y - offset
                    po_to.Y = p_to.Y - offset
                Else
                    po_from.Y = p_from.Y + offset
                    po_to.Y = p_to.Y + offset
                End If
            Else
                ' For a slanted segment the normal's components are offset·cos and offset·sin of
                ' the slope angle, and the quadrant tests below choose their signs. Example: slope
                ' 1 with offset 2 moves each end by about 1.414 in x and in y.
                Dim alfa_uhol As Double = Math.Abs(Math.Atan(SM))
                Dim PravyYSign As Double = offset * Math.Cos(alfa_uhol)
                Dim PravyXSign As Double = offset * Math.Sin(alfa_uhol)
                If p_from.X < p_to.X Then
                    po_from.Y = p_from.Y - PravyYSign : po_to.Y = p_to.Y - PravyYSign
                    If p_from.Y < p_to.Y Then
                        po_from.X = p_from.X + PravyXSign
                        po_to.X = p_to.X + PravyXSign
                    Else
                        po_from.X = p_from.X - PravyXSign
                        po_to.X = p_to.X - PravyXSign
                    End If
                Else
                    po_from.Y = p_from.Y + PravyYSign : po_to.Y = p_to.Y + PravyYSign
                    If p_from.Y < p_to.Y Then
                        po_from.X = p_from.X + PravyXSign
                        po_to.X = p_to.X + PravyXSign
                    Else
                        po_from.X = p_from.X - PravyXSign
                        po_to.X = p_to.X - PravyXSign
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_OffsetLineSegment", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the arc from p_from to p_to around p_center; the radius is taken from p_center to
    ''' p_to only, and both angles are directions from p_center in degrees as
    ''' Inner_AngleOfLine_Smernice returns them.
    ''' </summary>
    Public Sub ArcOfCirclePartAngleByThreePoints(p_from As unEdPoint, p_center As unEdPoint, p_to As unEdPoint, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        Inner_ArcOfCirclePartAngleByThreePoints(p_from, p_center, p_to, arc_vertexes, point_count)
    End Sub
    Private Sub Inner_ArcOfCirclePartAngleByThreePoints(p_from As unEdPoint, p_center As unEdPoint, p_to As unEdPoint, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        ' Coincident ends give no arc and leave arc_vertexes as passed, which Inner_OffsetPolyLine
        ' checks for Nothing.
        If PointToPointDistance(p_from, p_to) > 0.0 Then
            Dim uhol_first As Double = Inner_AngleOfLine_Smernice(p_center.X, p_center.Y, p_from.X, p_from.Y)
            Dim uhol_last As Double = Inner_AngleOfLine_Smernice(p_center.X, p_center.Y, p_to.X, p_to.Y)
            Dim r As Double = PointToPointDistance(p_center, p_to)
            ' GetPointsOf_ARC receives r twice, as both radii, with the start and end angles and
            ' point_count.
            GetPointsOf_ARC(p_center, r, r, uhol_first, uhol_last, arc_vertexes, point_count)
        End If
    End Sub
End Module
