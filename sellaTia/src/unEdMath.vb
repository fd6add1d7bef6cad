' Plane geometry helpers for vertex lists held as Point, PointF or unEdPoint: slopes and angles,
' distances from a point to segments and polylines, positions by length or percentage along a
' polyline, splitting, trimming and offsetting polylines, intersections, inside tests, lengths,
' areas, centroids, buffers, and sampled arcs and ellipses. Many public overloads unpack
' coordinates into Double for a private Inner_ routine and differ only in how they round the
' result, with CInt or CSng. PointToLineDistance underlies PointToPolylineDistance,
' ComputeRelativeAddress and the split routines, while CreateBufferVertexes builds on
' OffsetPolyLine, half-circle arcs and GetPointsOf_ELLIPSE. The module keeps no state, and results
' come back as return values or through ByRef arguments.
Imports sellaTia.TypeLib


Module unEdMath

    ''' <summary>
    ''' Both public overloads only unpack X and Y into Inner_SmernicePrimky, so Point and unEdPoint
    ''' inputs follow the same slope convention.
    ''' </summary>
    Public Function SmernicePrimky(a As Point, b As Point) As Double
        Return Inner_SmernicePrimky(a.X, a.Y, b.X, b.Y)
    End Function
    Public Function SmernicePrimky(a As unEdPoint, b As unEdPoint) As Double
        Return Inner_SmernicePrimky(a.X, a.Y, b.X, b.Y)
    End Function
    ''' <summary>
    ''' Returns the slope dy/dx, with special values for lines parallel to an axis: a vertical line
    ''' (dx = 0, which also covers coincident points) gives 0, and a horizontal line gives
    ''' Double.NaN. So (0,0)-(2,4) gives 2, (0,0)-(3,0) gives NaN and (1,0)-(1,5) gives 0. The
    ''' callers in this module (angles, offsets, arcs, LineTrimOrExtend, IsTriangle and the
    ''' circumcenter) all read 0 as vertical and NaN as horizontal, so the two values cannot be
    ''' swapped here without changing all of them.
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
    ''' Y-intercept b of y = k*x + b through the two points, from (x2*y1 - x1*y2)/(x2 - x1). For
    ''' (0,1) and (2,5) that is (2 - 0)/2 = 1, which matches y = 2x + 1. A vertical line has no
    ''' intercept and returns 0.
    ''' </summary>
    Private Function Inner_PosunPrimky(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim PP As Double = 0.0
        If x2 - x1 <> 0.0 Then
            PP = (x2 * y1 - x1 * y2) / (x2 - x1)
        End If
        Return PP
    End Function

    'vraci true pokud jsou primky A a B kolme
    Private Function PrimkyJsouKolme(ByVal a1 As unEdPoint, ByVal a2 As unEdPoint, ByVal b1 As unEdPoint, ByVal b2 As unEdPoint) As Boolean
        ' The vertical and horizontal cases are settled by comparing coordinates first, because
        ' the slope convention of SmernicePrimky (0 for vertical, NaN for horizontal) would make
        ' the product test below fail for them.
        PrimkyJsouKolme = False
        If a1.X = a2.X Then
            PrimkyJsouKolme = (b1.Y = b2.Y)
        ElseIf b1.X = b2.X Then
            PrimkyJsouKolme = (a1.Y = a2.Y)
        Else
            Dim smp_a As Double = SmernicePrimky(a1, a2)
            Dim smp_b As Double = SmernicePrimky(b1, b2)
            ' The slope product is compared with -1 exactly, with no tolerance. Slopes 2 and -0.5
            ' give exactly -1 and pass, but slopes whose product only comes out near -1 after
            ' rounding return False. A horizontal line reaching this branch has slope NaN, so the
            ' product is NaN and the result is False.
            PrimkyJsouKolme = ((smp_a * smp_b) = -1.0)
        End If
    End Function

    'na zaklade polohy 2 bodu na primce udaneho smerem, urci polohu hledaneho 3. bodu na zadane vzdalenosti
    Private Sub BodNaPrimceZeSmeru(ByVal a1 As unEdPoint, ByVal a2 As unEdPoint, ByVal odkud As unEdPoint, ByVal delka As Double, ByRef b As unEdPoint)
        ' Writes into b the point that lies delka away from odkud in the direction from a1 to a2.
        ' Lines parallel to an axis are handled first, without normalising: a vertical a1-a2 moves
        ' odkud by +delka in Y and a horizontal one by +delka in X, whichever way a2 lies from a1.
        ' Coincident a1 and a2 take the vertical branch, so the division below never sees a zero
        ' length.
        If a1.X = a2.X Then 'body A a B leza na primce s normalou y
            b.X = odkud.X
            b.Y = odkud.Y + delka
            Exit Sub
        End If
        If a1.Y = a2.Y Then 'body A a B leza na primce s normalou x
            b.Y = odkud.Y
            b.X = odkud.X + delka
            Exit Sub
        End If
        'vypocitame smerove cosiny
        Dim cosSmery_x As Double = (a2.X - a1.X)
        Dim cosSmery_y As Double = (a2.Y - a1.Y)
        ' In the general case the step is delka times the unit direction (a2 - a1)/|a2 - a1|. For
        ' a1 (0,0), a2 (3,4), odkud (10,10) and delka 5 the cosines are 0.6 and 0.8, so b =
        ' (13,14).
        Dim normovani As Double = PointToPointDistance(a1, a2)
        cosSmery_x = cosSmery_x * delka / normovani
        cosSmery_y = cosSmery_y * delka / normovani
        b.X = odkud.X + cosSmery_x
        b.Y = odkud.Y + cosSmery_y
    End Sub

    ''' <summary>
    ''' Unit vector from start_point to end_point, rounded to integers with CInt, so each component
    ''' ends up as -1, 0 or 1. From (0,0) to (3,4) the unit vector is (0.6, 0.8), which rounds to
    ''' (1,1). Coincident points give (0,0).
    ''' </summary>
    Public Function UnitVector_Point(ByVal start_point As Point, ByVal end_point As Point) As Point
        Dim V As New Point()
        Dim vx As Double = 0, vy As Double = 0
        Internal_UnitVector(start_point, end_point, vx, vy)
        V.X = CInt(vx) : V.Y = CInt(vy)
        Return V
    End Function
    ''' <summary>
    ''' The same unit vector kept at Single precision, so (0,0) to (3,4) gives (0.6, 0.8).
    ''' </summary>
    Public Function UnitVector_PointF(ByVal start_point As Point, ByVal end_point As Point) As PointF
        Dim V As New PointF()
        Dim vx As Double = 0, vy As Double = 0

        Internal_UnitVector(start_point, end_point, vx, vy)

        V.X = CSng(vx) : V.Y = CSng(vy)
        Return V
    End Function
    ''' <summary>
    ''' The same unit vector at full Double precision, returned in a new unEdPoint with only X and Y
    ''' set.
    ''' </summary>
    Public Function UnitVector_unEdPoint(ByVal start_point As Point, ByVal end_point As Point) As unEdPoint
        Dim V As New unEdPoint()
        Dim vx As Double = 0, vy As Double = 0
        Internal_UnitVector(start_point, end_point, vx, vy)

        V.X = vx : V.Y = vy

        Return V
    End Function
    ''' <summary>
    ''' Shared by the three UnitVector_ functions. It writes the normalised difference end - start
    ''' into vx and vy, and writes 0 to both when the points coincide, so no division by zero
    ''' happens.
    ''' </summary>
    Private Sub Internal_UnitVector(start_point As Point, end_point As Point, ByRef vx As Double, ByRef vy As Double)
        vx = end_point.X - start_point.X
        vy = end_point.Y - start_point.Y
        Dim D As Double = Math.Sqrt(vx * vx + vy * vy)
        If D <> 0 Then vx /= D Else vx = 0
        If D <> 0 Then vy /= D Else vy = 0
    End Sub

    ''' <summary>
    ''' Euclidean distance in the XY plane. Z is added only when Use3D is True, and no call in this
    ''' module sets Use3D, so every length measured here is planimetric even for 3D vertex lists.
    ''' (0,0,0) to (3,4,12) gives 5, or 13 with Use3D.
    ''' </summary>
    Public Function PointToPointDistance(p1 As unEdPoint, p2 As unEdPoint, Optional Use3D As Boolean = False) As Double
        Dim D As Double = Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2)
        If Use3D Then
            D += Math.Pow(p1.Z - p2.Z, 2)
        End If
        Return Math.Sqrt(D)
    End Function
    Public Function PointToPointDistance(p1 As PointF, p2 As PointF) As Double
        Return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function
    Public Function PointToPointDistance(p1 As Point, p2 As Point) As Double
        Return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function


    '___30.08.2010
    '___vypocita vzdalenost bodu PP (x0,y0) od primky AB (x1,y1)(x2,y1)
    'nevratovo funguje pro hodnoty menshi 1000 pokud vstupuji pixelove hodnoty
    Public Function PointToLineDistance(ByVal AB() As Point, ByVal start_index As Integer, ByVal PP As Point, ByRef cp As Point) As Double
        Dim D, X3, Y3 As Double
        '___4_varianty___________________________________
        'x=x1
        'y=y1
        'inak
        'y = a*x1   b 'bokom
        'y = a*x1  -b 'znamienkom
        Dim a_vypoctena As Double 'perpendicularAngle
        Dim b_vypoctena As Double
        Dim KonstantaX1, KonstantaY1 As Integer
        Dim PosunutyX As Double
        Dim Dc1, DC As Double
        Dim POINTP As Integer
        ' -1000 means the distance has not been computed yet. A real distance is never negative,
        ' so a -1000 at the end means the unclamped line distance D is the answer.
        Dim distance_counted As Double = -1000
        Dim is_axis_parallel As Boolean = False
        Try
            ' Vertical segment: the foot is (A.X, PP.Y), moved to the nearer endpoint's Y when PP
            ' lies above or below both endpoints.
            If AB(start_index + 1).X = AB(start_index).X Then 'body A leza v primce s normalou y
                'pokud se bod P promita na ruzenc mimo usecku v blizsim bodu
                cp.X = AB(start_index).X : cp.Y = PP.Y
                If (PP.Y > AB(start_index).Y And PP.Y > AB(start_index + 1).Y) Or (PP.Y < AB(start_index).Y And PP.Y < AB(start_index + 1).Y) Then
                    If Math.Abs(cp.Y - AB(start_index).Y) < Math.Abs(cp.Y - AB(start_index + 1).Y) Then cp.Y = AB(start_index).Y Else cp.Y = AB(start_index + 1).Y
                End If
                is_axis_parallel = True
            End If

            ' Horizontal segment, handled the same way on the other axis. A zero-length segment
            ' passes both tests and ends with cp on the segment's single point.
            If AB(start_index + 1).Y = AB(start_index).Y Then 'x=y1, body A a B leza v primce s normalou x
                cp.X = PP.X
                'pokud se bod P promita na ruzenc mimo usecku v blizsim bodu
                If (PP.X > AB(start_index).X And PP.X > AB(start_index + 1).X) Or (PP.X < AB(start_index).X And PP.X < AB(start_index + 1).X) Then
                    If Math.Abs(cp.X - AB(start_index).X) < Math.Abs(cp.X - AB(start_index + 1).X) Then cp.X = AB(start_index).X Else cp.X = AB(start_index + 1).X
                End If
                cp.Y = AB(start_index).Y
                is_axis_parallel = True
            End If

            If is_axis_parallel Then
                distance_counted = Math.Sqrt((Math.Abs(PP.X - cp.X) * Math.Abs(PP.X - cp.X)) + (Math.Abs(PP.Y - cp.Y) * Math.Abs(PP.Y - cp.Y)))
            Else
                'main flow
                POINTP = PP.Y : If AB(start_index).Y > POINTP Then POINTP = AB(start_index).Y
                If AB(start_index + 1).Y > POINTP Then POINTP = AB(start_index + 1).Y

                ' KonstantaY1 and KonstantaX1 are the flipped Y of PP and of A. PosunutyX works
                ' out to A.Y - B.Y, the rise of the segment in the flipped frame.
                KonstantaY1 = -(PP.Y - POINTP) : KonstantaX1 = -(AB(start_index).Y - POINTP)
                PosunutyX = -(AB(start_index + 1).Y - POINTP) - KonstantaX1

                ' a_vypoctena is the segment's slope in the flipped frame, which is the negative
                ' of its screen slope. For A (0,0), B (4,4) and PP (0,4): POINTP is 4, KonstantaY1
                ' is 0, KonstantaX1 is 4, PosunutyX is -4 and a = -1.
                a_vypoctena = PosunutyX / (AB(start_index + 1).X - AB(start_index).X)
                b_vypoctena = -a_vypoctena
                ' Y3 and X3 together give the vertical residual of PP against the infinite line
                ' through A: X3 = a*(A.X - PP.X) + (A.Y - PP.Y). In the example Y3 = -4 and X3 =
                ' -4. The sign of X3 tells which side of the line PP lies on.
                Y3 = (a_vypoctena * AB(start_index).X) - KonstantaX1

                'x, y pnkx v interceptu
                'x1,y1 koef x 
                '=(y2-y1)/(x2-x1) * (x3-x1)+y1
                'C bod od ktereho se pocita vzdalenost (pnkx3,pnky3) = PP 
                'A bod k ktereho se pocita vzdalenost (pnkx1,pnky1) = AB(i)
                'posunuta primka genericke rovnice primky y=x*a-b
                X3 = (b_vypoctena * PP.X) + KonstantaY1 + Y3
                ' Dividing the vertical residual by sqrt(a^2 + 1) gives the perpendicular distance
                ' to the infinite line: 4 / sqrt(2) = 2.83 in the example.
                D = Math.Abs(X3) / Math.Sqrt((b_vypoctena * b_vypoctena) + 1)


                'vypocteme D, dopocita do delky usecky AB prepony a kateta posunuteho rovnorameneho trouhelniku 
                'ofsety proti Bx,By jsou vetsinou zaporne pripadne kladne, pokud pri alokaci bodu P dojde ke zmene polohy z pozice 
                'protlehla primka leva P leva A vpravo B, vychazi totiz primka posunuta vetsinou zaporne s tim, ze pokud je ve zmenene
                'pozici P ktera se otactuje o kladny Quadrant (s jeho zmenseni o -90 stupnu) posunuta primka AB naden, posunuta primka bude 
                'kladna a tim se otoci i vypocet propocitavani

                DC = Math.Sin(Math.Atan(Math.Abs(a_vypoctena))) * Math.Abs(D) : Dc1 = Math.Cos(Math.Atan(Math.Abs(a_vypoctena))) * Math.Abs(D)
                ' The sign of the slope and the side given by X3 choose the direction from PP to
                ' the foot. The example has a <= 0 and X3 <= 0, so cp = (0 + 2, 4 - 2) = (2,2),
                ' the true foot on the line y = x. The foot is rounded with CInt, so cp can sit up
                ' to half a pixel off the line.
                If a_vypoctena > 0 Then
                    If X3 > 0 Then
                        cp.X = CInt(PP.X + DC) : cp.Y = CInt(PP.Y + Dc1)
                    Else
                        cp.X = CInt(PP.X - DC) : cp.Y = CInt(PP.Y - Dc1)
                    End If
                Else
                    If X3 > 0 Then
                        cp.X = CInt(PP.X - DC) : cp.Y = CInt(PP.Y + Dc1)
                    Else
                        cp.X = CInt(PP.X + DC) : cp.Y = CInt(PP.Y - Dc1)
                    End If
                End If

                ' Each coordinate of the foot is clamped separately to the nearer endpoint's value
                ' when it lies outside both endpoints' range. This pulls a foot that falls beyond
                ' either end of the segment back into the segment's bounding box.
                Dim clamped_x As Integer = cp.X
                Dim clamped_y As Integer = cp.Y
                If (cp.X > AB(start_index).X And cp.X > AB(start_index + 1).X) Or (cp.X < AB(start_index).X And cp.X < AB(start_index + 1).X) Then
                    If Math.Abs(cp.X - AB(start_index).X) < Math.Abs(cp.X - AB(start_index + 1).X) Then clamped_x = AB(start_index).X Else clamped_x = AB(start_index + 1).X
                End If
                If (cp.Y > AB(start_index).Y And cp.Y > AB(start_index + 1).Y) Or (cp.Y < AB(start_index).Y And cp.Y < AB(start_index + 1).Y) Then
                    If Math.Abs(cp.Y - AB(start_index).Y) < Math.Abs(cp.Y - AB(start_index + 1).Y) Then clamped_y = AB(start_index).Y Else clamped_y = AB(start_index + 1).Y
                End If
                ' Only a clamped foot recomputes the distance. An unclamped foot leaves
                ' distance_counted at -1000, so the line distance D is returned.
                If (clamped_x <> cp.X) Or (clamped_y <> cp.Y) Then
                    cp.X = clamped_x : cp.Y = clamped_y
                    distance_counted = Math.Sqrt((Math.Abs(PP.X - cp.X) * Math.Abs(PP.X - cp.X)) + (Math.Abs(PP.Y - cp.Y) * Math.Abs(PP.Y - cp.Y)))
                End If
            End If

        Catch ex As Exception
            ' After logging, control falls through to the return below, which yields D; D is 0
            ' when the failure came before it was set.
            GlobalWriteError("unEdMath:PointToLineDistance:Point", ex, "", "unEd")
        End Try

        If distance_counted = -1000 Then
            Return D
        Else
            Return distance_counted
        End If

    End Function
    ''' <summary>
    ''' List overload: takes the segment at start_index and start_index + 1 and uses the
    ''' floating-point segment routine below, so it returns the same signed result.
    ''' </summary>
    Public Function PointToLineDistance(ByVal AB As List(Of unEdPoint), ByVal start_index As Integer, ByVal PP As unEdPoint, ByRef cp As unEdPoint) As Double
        Return PointToLineDistance(AB(start_index), AB(start_index + 1), PP, cp)
    End Function
    ''' <summary>
    ''' Distance from PP to the segment line_start-line_end, with the closest point copied into cp,
    ''' which must already be an instance. The sign of the result matters: a positive result means
    ''' the foot of the perpendicular lies on the segment, and a negative one means the nearest
    ''' point is an endpoint or the segment is shorter than 0.01. If PP is within 0.01 of an
    ''' endpoint, that small positive distance is returned and cp becomes PP. -1000 is returned
    ''' after a logged exception.
    ''' </summary>
    Friend Function PointToLineDistance(line_start As unEdPoint, line_end As unEdPoint, PP As unEdPoint, ByRef cp As unEdPoint) As Double
        Dim distance_counted As Double = -1000
        Try
            Dim small_value As Double = 0.01
            Dim point_to_line_distance As Double = PointToPointDistance(line_start, PP)
            If point_to_line_distance > small_value Then
                point_to_line_distance = PointToPointDistance(line_end, PP)
            End If
            If point_to_line_distance < small_value Then
                cp.Copy(PP)
                Return point_to_line_distance
            End If

            Dim s1 As Double = PointToPointDistance(line_start, line_end)
            ' A segment shorter than 0.01 is treated as a point: the negated distance to
            ' line_start is returned and cp becomes line_start.
            If s1 < small_value Then ' line is too short or not valid
                distance_counted = -1 * PointToPointDistance(line_start, PP)
                cp.Copy(line_start)
                Return distance_counted
            End If

            ' u is the projection parameter of PP on the segment, dot(PP - start, end - start) /
            ' |end - start|^2, where 0 is line_start and 1 is line_end. The segment (0,0)-(10,0)
            ' with PP (4,3) gives u = 40/100 = 0.4.
            Dim u As Double = ((PP.X - line_start.X) * (line_end.X - line_start.X) + (PP.Y - line_start.Y) * (line_end.Y - line_start.Y)) / (Math.Pow(s1, 2))
            ' Inside the segment the foot is start + u*(end - start), with Z interpolated too, and
            ' the positive 2D distance is returned. In the example that is the foot (4,0) and the
            ' distance 3.
            If (0 <= u And u <= 1) Then
                cp.X = line_start.X + u * (line_end.X - line_start.X)
                cp.Y = line_start.Y + u * (line_end.Y - line_start.Y)
                cp.Z = line_start.Z + u * (line_end.Z - line_start.Z)
                distance_counted = PointToPointDistance(cp, PP)
            Else
                ' Outside the segment the nearer endpoint wins and its distance is returned
                ' negated. PP (12,3) gives u = 1.2 and distances of 3.61 to the end and 12.37 to
                ' the start, so the result is -3.61 with cp = (10,0). When both ends are equally
                ' far, line_end is chosen.
                point_to_line_distance = PointToPointDistance(line_end, PP)
                s1 = PointToPointDistance(line_start, PP)
                If point_to_line_distance > s1 Then
                    distance_counted = -1 * s1
                    cp.Copy(line_start)
                Else
                    distance_counted = -1 * point_to_line_distance
                    cp.Copy(line_end)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointToLineDistance:unEdPoint", ex, "", "unEd")
        End Try

        Return distance_counted
    End Function

    ''' <summary>
    ''' Picks the segment nearest to sPointUsing, then returns the absolute distance from sPointFrom
    ''' to that same segment, with its closest point in sPointOn. The two points can differ, so
    ''' choosing the segment and measuring the distance are separate steps. Ties keep the earlier
    ''' segment. A list with fewer than two vertices, or a logged exception, returns -1.
    ''' </summary>
    Public Function PointToPolylineDistance(ByVal sVertexes As List(Of unEdPoint), sPointFrom As unEdPoint, ByVal sPointUsing As unEdPoint, ByRef sPointOn As unEdPoint) As Double
        Dim polyline_distance As Double = -1
        Dim actual_distance As Double = -1
        Try
            Dim vertexes_count As Integer = sVertexes.Count
            If vertexes_count > 1 Then
                Dim temp_point_on As New unEdPoint()
                Dim temp_distance As Double = 0.0
                Dim point_on_line_index As Integer = -1
                For i As Integer = 0 To vertexes_count - 2
                    ' Math.Abs drops the sign that PointToLineDistance uses to mark endpoint hits,
                    ' so segments are compared by plain distance.
                    temp_distance = Math.Abs(PointToLineDistance(sVertexes, i, sPointUsing, temp_point_on))
                    If i = 0 OrElse (actual_distance > temp_distance) Then
                        actual_distance = temp_distance
                        point_on_line_index = i
                    End If
                Next
                ' point_on_line_index is at least 0 here, because the loop ran at least once and
                ' its first pass always records segment 0.
                polyline_distance = Math.Abs(PointToLineDistance(sVertexes, point_on_line_index, sPointFrom, sPointOn))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointToPolylineDistance", ex, "", "unEd")
        End Try
        Return polyline_distance
    End Function
    ''' <summary>
    ''' Absolute distance from sPointFrom to the nearest segment of the polyline, with the closest
    ''' point copied into sPointOn, which must be an instance. With is_polygon the closing edge from
    ''' the last vertex back to the first is tested too, so the list is treated as closed. Ties keep
    ''' the earlier segment because the comparison is strict. Fewer than two vertices return -1 and
    ''' leave sPointOn untouched.
    ''' </summary>
    Public Function PointToPolylineDistance(ByVal sVertexes As List(Of unEdPoint), sPointFrom As unEdPoint, ByRef sPointOn As unEdPoint, Optional is_polygon As Boolean = False) As Double
        Dim actual_distance As Double = -1
        Try
            Dim vertexes_count As Integer = sVertexes.Count
            If vertexes_count > 1 Then
                Dim temp_point_on As New unEdPoint()
                Dim temp_distance As Double = 0.0
                For i As Integer = 0 To vertexes_count - 2
                    temp_distance = PointToLineDistance(sVertexes, i, sPointFrom, temp_point_on)
                    temp_distance = Math.Abs(temp_distance)
                    If i = 0 OrElse (actual_distance > temp_distance) Then
                        actual_distance = temp_distance
                        ' The candidate is copied rather than referenced, because temp_point_on is
                        ' reused and overwritten by every later segment.
                        sPointOn.Copy(temp_point_on)
                    End If
                Next
                If is_polygon Then 'check last vertex and first vertex
                    temp_distance = PointToLineDistance(sVertexes.Item(sVertexes.Count - 1), sVertexes.Item(0), sPointFrom, temp_point_on)
                    temp_distance = Math.Abs(temp_distance)
                    If actual_distance > temp_distance Then
                        actual_distance = temp_distance
                        sPointOn.Copy(temp_point_on)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointToPolylineDistance", ex, "", "unEd")
        End Try
        Return actual_distance
    End Function
    ''' <summary>
    ''' Projects sPoint onto the nearest segment of the polyline (the earlier segment on ties) and
    ''' overwrites sPoint with that projection, so the caller's point moves. Returns the absolute
    ''' distance from the original position. With fewer than two vertices, or when an exception is
    ''' logged first, it returns -1 and leaves sPoint and AddressLength untouched.
    ''' </summary>
    Public Function PointToPolylineDistance(ByVal sVertexes As List(Of unEdPoint), ByRef sPoint As unEdPoint, ByRef AddressLength As Double) As Double
        Dim orign_actual_distance As Double = -1
        Try
            'get the distance of sPoint to the sVertexes and return the pnk on linesegment with sVerteses and with sPoint
            'AddressLength is the length between sVertexes(0) and the point sVertexes(index of line segment)+sPoint
            Dim vertexes_count As Integer = sVertexes.Count
            If vertexes_count > 0 Then
                Dim temp_point_on As New unEdPoint(), actual_point_on As New unEdPoint()
                Dim distance_counted As Double = 0.0
                Dim line_segment_index As Integer = -1
                Dim j As Integer = 0
                For i As Integer = 0 To vertexes_count - 2
                    distance_counted = PointToLineDistance(sVertexes, i, sPoint, temp_point_on)
                    distance_counted = Math.Abs(distance_counted)
                    If i = 0 OrElse (orign_actual_distance > distance_counted) Then
                        orign_actual_distance = distance_counted
                        actual_point_on.Copy(temp_point_on)
                        line_segment_index = i
                    End If
                Next
                ' Worked case: vertices (0,0), (10,0), (10,10) and sPoint (12,5). Segment 0 gives
                ' |-5.39| to its endpoint (10,0), and segment 1 gives 2 with the foot (10,5), so
                ' index 1 wins. The loop below sums segment 0 (length 10), and AddressLength = 10
                ' + 5 = 15.
                If line_segment_index > -1 Then
                    sPoint.Copy(actual_point_on)
                    distance_counted = 0.0
                    ' The index is lowered by one so the loop sums only the segments before the
                    ' chosen one. It is then restored, so that the last term measures from the
                    ' chosen segment's start vertex.
                    If line_segment_index > 0 Then
                        line_segment_index -= 1
                        For j = 0 To line_segment_index
                            distance_counted += PointToPointDistance(sVertexes(j), sVertexes(j + 1))
                        Next
                        line_segment_index += 1
                    End If
                    AddressLength = distance_counted + PointToPointDistance(sVertexes.Item(line_segment_index), sPoint)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointToPolylineDistance", ex, "", "unEd")
        End Try
        Return orign_actual_distance
    End Function

    ''' <summary>
    ''' AddressLength is a percentage of the total length. The direction comes from AngleOfLine,
    ''' and the computed point is then replaced by its projection onto segment i, which
    ''' keeps it on that segment. An empty list returns Nothing.
    ''' </summary>
    Public Function PointOnPolylineFromDistance_old(ByVal sVertexes As List(Of unEdPoint), ByVal AddressLength As Double, ByRef from_vertex_index As Integer) As unEdPoint
        Dim result_point As unEdPoint = Nothing           'returned the point on according to AdresaKm
        Try
            Dim vertexes_count As Integer = sVertexes.Count
            If vertexes_count > 0 Then
                result_point = New unEdPoint()
                Dim LenghtOfPolyline As Double = LengthOfPolyline(sVertexes)        'length of the profile
                ' AddressLength is scaled from percent into length units: 75 on a polyline of
                ' total length 20 gives a target of 15.
                Dim LenghtOfPolylineFromAddress As Double = LenghtOfPolyline * (AddressLength / 100.0)    'the length of profile according to the new LengthOfPolyline = AdresaKm
                ' The segments are walked only when the target is strictly shorter than the total
                ' length. A target of 100 percent or more returns a copy of the last vertex and
                ' leaves from_vertex_index unchanged.
                If LenghtOfPolyline > LenghtOfPolylineFromAddress Then 'on the entering x the inner distance smaler then the length of the profile
                    Dim L As Double = 0.0 'the length of in inner vertex index in the profile
                    Dim LineSegmentLength As Double = 0.0
                    Dim last_i As Integer = sVertexes.Count - 2
                    For i As Integer = 0 To last_i
                        LineSegmentLength = PointToPointDistance(sVertexes(i), sVertexes(i + 1))
                        L += LineSegmentLength 'the profile length and adding the index of the vertex
                        ' The point lies on the first segment whose running end length reaches the
                        ' target. For (0,0), (10,0), (10,10) and a target of 15, segment 0 ends at
                        ' 10 and segment 1 at 20, so i = 1.
                        If L >= LenghtOfPolylineFromAddress Then        'the suppposed point is middle linesegment the profile
                            from_vertex_index = i
                            ' AngleOfLine without IsForFont gives the direction from vertex i to
                            ' vertex i + 1 in degrees, counterclockwise from +X: 90 for the
                            ' segment (10,0)-(10,10). The 360 check only folds a full turn back to
                            ' 0.
                            Dim angle As Double = AngleOfLine(sVertexes, i) 'angle of the line in absis x
                            If angle >= 360.0 Then angle -= 360.0
                            angle = angle * Math.PI / 180.0                         'conversion angle to radians
                            L -= LineSegmentLength 'the substraction of the absis x from the lenght of the polyline with the length of the index vertex
                            ' Once L is stepped back to the length at the segment's start (10),
                            ' the target becomes the remainder along this segment (5). The point
                            ' is therefore (10 + 5 cos 90, 0 + 5 sin 90) = (10,5).
                            LenghtOfPolylineFromAddress -= L 'distance between VertexKm(i) and PointOnPolylineFromDistance                        
                            result_point.X = sVertexes(i).X + LenghtOfPolylineFromAddress * Math.Cos(angle) 'line segment adding the differences
                            result_point.Y = sVertexes(i).Y + LenghtOfPolylineFromAddress * Math.Sin(angle)
                            PointToLineDistance(sVertexes, i, result_point, result_point)
                            Exit For
                        End If
                    Next
                Else
                    result_point.Copy(sVertexes(sVertexes.Count - 1))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointOnPolylineFromDistance", ex, "", "unEd")
        End Try
        Return result_point
    End Function
    ''' <summary>
    ''' The same walk as the list version, without the final
    ''' projection. The coordinates are rounded with CInt. An empty array returns (0,0).
    ''' </summary>
    Public Function PointOnPolylineFromDistance_old(ByVal sVertexes As Point(), ByVal AddressLength As Double, ByRef from_vertex_index As Integer) As Point
        ' result_point starts as (0,0) because Point is a Structure, and that value is also
        ' returned after a logged exception.
        Dim result_point As Point                    'returned the point on according to AdresaKm
        Try
            If sVertexes.Length > 0 Then
                Dim LenghtOfPolyline As Double = LengthOfPolyline(sVertexes)                                'length of the profile
                Dim LenghtOfPolylineFromAddress As Double = LenghtOfPolyline * (AddressLength / 100.0)    'the length of profile according to the new LengthOfPolyline = AdresaKm
                If LenghtOfPolyline > LenghtOfPolylineFromAddress Then                                      'on the entering x the inner distance smaler then the length of the profile
                    Dim L As Double = 0.0                                                                   'the length of in inner vertex index in the profile
                    Dim LineSegmentLength As Double = 0.0
                    For i As Integer = 0 To sVertexes.Length - 2
                        LineSegmentLength = PointToPointDistance(sVertexes(i), sVertexes(i + 1))
                        L += LineSegmentLength                              'the profile length and adding the index of the vertex
                        If L >= LenghtOfPolylineFromAddress Then            'the suppposed point is middle linesegment the profile
                            from_vertex_index = i
                            Dim angle As Double = AngleOfLine(sVertexes, i)        'angle of the line in absis x
                            If angle >= 360.0 Then angle -= 360.0
                            angle = angle * Math.PI / 180.0                 'conversion angle to radians
                            L -= LineSegmentLength                          'the substraction of the absis x from the lenght of the polyline with the length of the index vertex
                            LenghtOfPolylineFromAddress -= L                'distance between VertexKm(i) and PointOnPolylineFromDistance                        
                            ' Each coordinate is rounded separately with CInt, so the returned
                            ' point can lie up to half a unit off the segment.
                            result_point.X = CInt(sVertexes(i).X + LenghtOfPolylineFromAddress * Math.Cos(angle)) 'line segment adding the differences
                            result_point.Y = CInt(sVertexes(i).Y + LenghtOfPolylineFromAddress * Math.Sin(angle))
                            Exit For
                        End If
                    Next
                Else
                    ' A target at or beyond the total length returns the last vertex itself, as a
                    ' value copy because Point is a Structure.
                    result_point = sVertexes(sVertexes.Length - 1)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointOnPolylineFromDistance", ex, "", "unEd")
        End Try
        Return result_point
    End Function

    ''' <summary>
    ''' Returns a new unEdPoint at a given distance along the polyline from its first vertex, and
    ''' sets segment_index to the segment that holds it. distance is a percentage of the total 2D
    ''' length unless IsDistanceRelativeAddressInPercents is False. A negative distance, a distance
    ''' beyond the total length, an empty list or a zero-length polyline returns Nothing with
    ''' segment_index 0. The one exception is distance 0, which returns a copy of the first vertex
    ''' even for a one-vertex list.
    ''' </summary>
    Public Function PointOnPolylineFromDistance(list_of_points As List(Of unEdPoint), distance As Double, ByRef segment_index As Integer, Optional IsDistanceRelativeAddressInPercents As Boolean = True) As unEdPoint
        Try
            If list_of_points.Count > 0 AndAlso distance >= 0 Then
                If distance = 0 Then
                    segment_index = 0
                    Return New unEdPoint(list_of_points(0).X, list_of_points(0).Y, list_of_points(0).Z)
                Else
                    Dim list_length As Double = LengthOfPolyline(list_of_points)
                    If IsDistanceRelativeAddressInPercents Then
                        'adjust distance from % to length units
                        distance *= list_length / 100
                    End If
                    If list_length > 0 AndAlso list_length >= distance Then
                        Dim index As Integer = list_of_points.Count - 1
                        ' A remainder under 0.01 snaps to a copy of the last vertex and reports
                        ' the last segment, Count - 2.
                        If list_length - distance < 0.01 Then
                            segment_index = index - 1
                            Return New unEdPoint(list_of_points(index).X, list_of_points(index).Y, list_of_points(index).Z)
                        Else
                            index -= 1
                            Dim d As Double = distance
                            Dim p_on As unEdPoint = Nothing
                            ' PointOnLineSegmentByDistance returns Nothing while d is longer than
                            ' the current segment, so each miss subtracts that segment's length
                            ' and moves on. For (0,0), (10,0), (10,10) at 75 percent, d = 15
                            ' misses segment 0, drops to 5 and gives (10,5) on segment 1. A
                            ' zero-length segment always misses and subtracts 0.
                            For i As Integer = 0 To index
                                p_on = PointOnLineSegmentByDistance(list_of_points(i), list_of_points(i + 1), d)
                                If p_on Is Nothing Then
                                    d -= PointToPointDistance(list_of_points(i), list_of_points(i + 1))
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
            GlobalWriteError("unEdMath:PointOnPolylineFromDistance", ex, "", "unEd")
        End Try

        segment_index = 0
        Return Nothing
    End Function
    ''' <summary>
    ''' Integer version of the walk above. Results are rounded with CInt, and failures return (0,0)
    ''' with segment_index 0.
    ''' </summary>
    Public Function PointOnPolylineFromDistance(array_of_points As Point(), distance As Double, ByRef segment_index As Integer, Optional IsDistanceRelativeAddressInPercents As Boolean = True) As Point
        Try
            If array_of_points.Count > 0 AndAlso distance >= 0 Then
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
                        If list_length - distance < 0.01 Then
                            segment_index = index - 1
                            Return New Point(array_of_points(index).X, array_of_points(index).Y)
                        Else
                            index -= 1
                            Dim d As Double = distance
                            Dim p_on As New Point()
                            For i As Integer = 0 To index
                                p_on = PointOnLineSegmentByDistance(array_of_points(i), array_of_points(i + 1), d)
                                ' (0,0) is the value the Point overload of
                                ' PointOnLineSegmentByDistance returns when d lies beyond the
                                ' segment, so it is read as a miss.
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
            GlobalWriteError("unEdMath:PointOnPolylineFromDistance", ex, "", "unEd")
        End Try

        segment_index = 0
        Return New Point()
    End Function
    'returns point on the line segment using distance from the start point
    Public Function PointOnLineSegmentByDistance(start_point As unEdPoint, end_point As unEdPoint, distance As Double) As unEdPoint
        Try
            Dim L As Double = PointToPointDistance(start_point, end_point)
            ' Returns Nothing unless the segment has positive 2D length and 0 <= distance <= L.
            ' Exactly 0 or exactly L returns a copy of the matching endpoint. Any other distance
            ' moves the start by distance along the direction (dX, dY, dZ)/L.
            If L > 0 AndAlso distance >= 0 AndAlso L >= distance Then
                If distance = 0 Then
                    Return New unEdPoint(start_point.X, start_point.Y, start_point.Z)
                ElseIf distance = L Then
                    Return New unEdPoint(end_point.X, end_point.Y, end_point.Z)
                Else
                    Dim dX As Double = end_point.X - start_point.X
                    Dim dY As Double = end_point.Y - start_point.Y
                    ' Z is divided by the same 2D length L, so it is interpolated in proportion to
                    ' planimetric distance. (0,0,0)-(3,4,10) has L = 5, and distance 2.5 gives
                    ' (1.5, 2, 5).
                    Dim dZ As Double = end_point.Z - start_point.Z
                    Dim Nx As Double = dX / L
                    Dim Ny As Double = dY / L
                    Dim Nz As Double = dZ / L
                    Return New unEdPoint(start_point.X + Nx * distance, start_point.Y + Ny * distance, start_point.Z + Nz * distance)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointOnLineSegmentByDistance", ex, "", "unEd")
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Integer overload with the same rules and CInt rounding of the interpolated point. It returns
    ''' a new Point (0,0) instead of Nothing when the distance is outside the segment or the segment
    ''' has zero length.
    ''' </summary>
    Public Function PointOnLineSegmentByDistance(start_point As Point, end_point As Point, ByVal distance As Double) As Point
        Try
            Dim L As Double = PointToPointDistance(start_point, end_point)
            If L > 0 AndAlso distance >= 0 AndAlso L >= distance Then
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
            GlobalWriteError("unEdMath:PointOnLineSegmentByDistance", ex, "", "unEd")
        End Try

        Return New Point
    End Function

    '___30.08.2010
    Public Sub DivideListOfVertexesIntoTwo_RoundVertexCoords(sVertexesToDivide As List(Of unEdPoint), ByRef sVertex As unEdPoint, _
                                                 ByRef V0 As List(Of unEdPoint), ByRef V1 As List(Of unEdPoint))
        ' Splits the polyline at the point on it closest to sVertex, working on integer copies of
        ' the coordinates scaled by 100, so at 0.01 resolution. sVertex is moved onto the polyline
        ' (X and Y rounded to 0.01, Z kept). V0 receives vertices 0 to index followed by that
        ' point, and V1 starts with the point followed by the remaining vertices, all as new
        ' unEdPoint copies. Coordinates beyond about 21.47 million overflow CInt after scaling;
        ' the exception is logged and the outputs stay as they were.
        Try
            Dim actual_distance As Double = -1
            Dim v_count As Integer = sVertexesToDivide.Count
            If v_count > 0 Then
                Dim distance As Double = 0.0
                Dim last_i As Integer = v_count - 1
                Dim point_sVertex(last_i) As Point
                For i As Integer = 0 To last_i
                    point_sVertex(i).X = CInt(100.0 * sVertexesToDivide(i).X)
                    point_sVertex(i).Y = CInt(100.0 * sVertexesToDivide(i).Y)
                Next
                Dim point_sVertex_cp As Point
                point_sVertex_cp.X = CInt(100.0 * sVertex.X)
                point_sVertex_cp.Y = CInt(100.0 * sVertex.Y)
                Dim point_sVertex_temp As Point
                Dim point_sVertex_cp_compare As Point
                last_i -= 1
                Dim index As Integer = -1
                For i As Integer = 0 To last_i
                    ' The integer PointToLineDistance never returns a negative value, so the raw
                    ' values can be compared directly. The first segment wins on ties.
                    distance = PointToLineDistance(point_sVertex, i, point_sVertex_cp, point_sVertex_temp)
                    If i = 0 OrElse (actual_distance > distance) Then
                        actual_distance = distance
                        point_sVertex_cp_compare = point_sVertex_temp
                        index = i
                    End If
                Next
                ' Worked case: (0,0), (10,0), (10,10) and sVertex (12,5) scale to (1200,500).
                ' Segment 1 wins with the foot (1000,500), so sVertex becomes (10,5), V0 = (0,0),
                ' (10,0), (10,5) and V1 = (10,5), (10,10).
                If index > -1 Then
                    sVertex.X = point_sVertex_cp_compare.X / 100.0
                    sVertex.Y = point_sVertex_cp_compare.Y / 100.0
                    ' V0_arr holds index + 2 entries: index + 1 vertices with the split point
                    ' last. V1_arr holds Count - index entries: the split point first, then Count
                    ' - index - 1 vertices. i2 fills V0 from slot 0 and i3 fills V1 from slot 1.
                    Dim V0_arr(index + 1) As unEdPoint
                    Dim V1_arr(sVertexesToDivide.Count - index - 1) As unEdPoint
                    Dim i2 As Integer = 0
                    Dim i3 As Integer = 1
                    V0_arr(index + 1) = New unEdPoint(sVertex)
                    V1_arr(0) = New unEdPoint(sVertex)
                    For i As Integer = 0 To sVertexesToDivide.Count - 1
                        If i <= index Then
                            V0_arr(i2) = New unEdPoint(sVertexesToDivide(i))
                            i2 += 1
                        Else
                            V1_arr(i3) = New unEdPoint(sVertexesToDivide(i))
                            i3 += 1
                        End If
                    Next
                    V0 = V0_arr.ToList
                    V1 = V1_arr.ToList
                Else
                    ' With a single vertex no segment is tested, index stays -1 and both lists are
                    ' cleared, which needs V0 and V1 to be existing lists. An empty input touches
                    ' nothing.
                    V0.Clear()
                    V1.Clear()
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:DivideListOfVertexesIntoTwo", ex, "", "unEd")
        End Try

    End Sub
    ''' <summary>
    ''' Splits the polyline at the point on it closest to sVertex, in full precision. sVertex gets
    ''' the X and Y of that point. V0 runs from the first vertex to the split and V1 from the split
    ''' to the last vertex. The split point is either an inserted copy of sVertex, placed at the end
    ''' of V0 and the start of V1, or, when index_compare marks the projection as lying within 0.01
    ''' of a vertex of the chosen segment, that vertex itself. V0 and V1 are created when Nothing,
    ''' otherwise cleared and refilled, and every stored point is a new copy.
    ''' </summary>
    Public Sub DivideListOfVertexesIntoTwo(sVertexesToDivide As List(Of unEdPoint), ByRef sVertex As unEdPoint, _
                                                 ByRef V0 As List(Of unEdPoint), ByRef V1 As List(Of unEdPoint))
        Try
            Dim actual_distance As Double = -1
            Dim V As Integer = sVertexesToDivide.Count
            If V > 0 Then
                ' V becomes the index of the last segment, Count - 2. With a single vertex it is
                ' -1, no segment is tested and both lists end up cleared.
                V -= 2
                Dim pnk_cp As New unEdPoint(), pnk_cp_compare As New unEdPoint()
                Dim distance As Double = 0.0
                Dim tolerance As Double = 0.01
                Dim index As Integer = -1
                Dim index_compare As Integer = -1
                For i As Integer = 0 To V
                    distance = Math.Abs(PointToLineDistance(sVertexesToDivide, i, sVertex, pnk_cp))
                    If i = 0 OrElse actual_distance > distance Then
                        actual_distance = distance
                        pnk_cp_compare.X = pnk_cp.X : pnk_cp_compare.Y = pnk_cp.Y
                        index = i

                        'if the P point projection is near the start or end point of the line segment, then detect those points
                        If distance < tolerance Then
                            ' The point is checked against the segment's start and then its end
                            ' only when it lies on the segment, within 0.01. index_compare then
                            ' holds the matching vertex's index, i or i + 1.
                            distance = PointToPointDistance(sVertexesToDivide(i), pnk_cp_compare)
                            If distance < tolerance Then
                                index_compare = i
                            Else
                                distance = PointToPointDistance(sVertexesToDivide(i + 1), pnk_cp_compare)
                                If distance < tolerance Then index_compare = i + 1
                            End If
                        End If
                    End If
                Next
                ' Worked case: (0,0), (10,0), (10,10) with sVertex (10, 0.005). Segment 0 gives
                ' 0.005 with the foot within 0.01 of its end, so index_compare = 1. Segment 1
                ' gives the same 0.005, which is not strictly less, so index stays 0. The build
                ' yields V0 = (0,0), (10,0) and V1 = (10,0), (10,10), reusing vertex 1 instead of
                ' inserting a point 0.005 away from it.
                If index > -1 Then
                    sVertex.X = pnk_cp_compare.X
                    sVertex.Y = pnk_cp_compare.Y
                    If V0 Is Nothing Then V0 = New List(Of unEdPoint)
                    V0.Clear()
                    If V1 Is Nothing Then V1 = New List(Of unEdPoint)
                    V1.Clear()
                    V = sVertexesToDivide.Count - 1
                    Dim pnk_cp_index As Integer = index
                    For i As Integer = 0 To V
                        If i < pnk_cp_index Then
                            V0.Add(New unEdPoint(sVertexesToDivide(i)))
                        ElseIf i = pnk_cp_index Then
                            V0.Add(New unEdPoint(sVertexesToDivide(i)))
                            If index_compare = -1 Then
                                V0.Add(New unEdPoint(sVertex))
                                V1.Add(New unEdPoint(sVertex))
                            ElseIf pnk_cp_index = index_compare Then
                                V1.Add(New unEdPoint(sVertexesToDivide(i)))
                            Else
                                V0.Add(New unEdPoint(sVertexesToDivide(i + 1)))
                            End If
                        Else
                            V1.Add(New unEdPoint(sVertexesToDivide(i)))
                        End If
                    Next
                Else
                    If V0 IsNot Nothing Then V0.Clear()
                    If V1 IsNot Nothing Then V1.Clear()
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:DivideListOfVertexesIntoTwo", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Relative address of sVertex along the polyline, in percent of its total 2D length. sVertex
    ''' itself is moved onto the polyline by the projecting overload of PointToPolylineDistance.
    ''' With (0,0), (10,0), (10,10) and sVertex (12,5) the walked length is 15 of 20, giving 75. A
    ''' zero-length polyline or a failed projection returns -1.
    ''' </summary>
    Public Function ComputeRelativeAddress(ByVal sVertexes As List(Of unEdPoint), ByRef sVertex As unEdPoint) As Single
        Dim adresa_km As Single = -1
        Try
            Dim delkaProfilu As Double = LengthOfPolyline(sVertexes)
            If delkaProfilu > 0.0 Then
                Dim delkaVnitrne As Double = 0.0
                If PointToPolylineDistance(sVertexes, sVertex, delkaVnitrne) > -1 Then
                    adresa_km = CSng(100.0 * (delkaVnitrne / delkaProfilu))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:CountRelativeAddress", ex, "", "unEd")
        End Try
        Return adresa_km
    End Function

#Region "zbytek"
    ''' <summary>
    ''' Midpoint of the segment, Z included.
    ''' </summary>
    Public Function GetMiddlePointOfSegment(p0 As unEdPoint, p1 As unEdPoint) As unEdPoint
        Return New unEdPoint((p0.X + p1.X) / 2.0, (p0.Y + p1.Y) / 2.0, (p0.Z + p1.Z) / 2.0)
    End Function
    '___31.03.2011
    'INputs: Line0, Line1, PointInside   ')loads the z val for the PointInside
    Friend Function FillPointZValue(Line0 As unEdPoint, Line1 As unEdPoint, ByRef point_on_line As unEdPoint) As Boolean
        ' Sets point_on_line.Z by linear interpolation along Line0-Line1, using the 2D distances
        ' from Line0 as the parameter, and returns True. If either endpoint has Z equal to 0, it
        ' returns False and leaves Z alone. With Line0 Z 10, Line1 Z 20, a segment of length 10
        ' and a point 2.5 from Line0, Z becomes 12.5.
        FillPointZValue = False
        If Line0.Z <> 0 AndAlso Line1.Z <> 0 Then
            Dim DelkaUsecky As Double = PointToPointDistance(Line0, Line1)
            Dim DelkaLinie As Double = PointToPointDistance(Line0, point_on_line)
            point_on_line.Z = LinearInterpolation(0, Line0.Z, DelkaUsecky, Line1.Z, DelkaLinie)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Straight-line interpolation through (x1,y1) and (x2,y2), evaluated at dx; outside [x1, x2]
    ''' it extrapolates. Equal x1 and x2 return the average of y1 and y2 instead of dividing by
    ''' zero.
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

    '___6.1.2012
    Public Function PolygonContainsPolyline(polygon As List(Of unEdPoint), polyline As List(Of unEdPoint)) As Boolean
        ' Returns True when every polyline vertex passes PointInPolygon and no polygon edge meets
        ' any polyline edge. Both loops wrap their last index to 0, so the polygon's closing edge
        ' and an edge from the polyline's last vertex back to its first are tested too.
        ' Intersections include segment endpoints, so an edge that merely touches the border also
        ' counts. An empty polyline returns True, and so does any logged exception, because the
        ' Catch falls through to Return True.
        Try
            Dim index2 As Integer
            For i As Integer = 0 To polyline.Count - 1
                If Not PointInPolygon(polygon, polyline(i)) Then Return False
            Next

            Dim i2 As unEdPoint = New unEdPoint()
            Dim index As Integer
            For i As Integer = 0 To polygon.Count - 1
                index = i + 1
                If i = polygon.Count - 1 Then index = 0

                For i1 As Integer = 0 To polyline.Count - 1
                    index2 = i1 + 1
                    If i1 = polyline.Count - 1 Then index2 = 0

                    If IntersectionOfTwoLines(polygon(i), polygon(index), polyline(i1), polyline(index2), i2, True, True) Then Return False
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("unEdMath:PolygonContainsPolyline", ex, "", "unEd")
        End Try

        Return True
    End Function
    ''' <summary>
    ''' The inclusive counterpart: returns True as soon as one polyline vertex is inside the polygon
    ''' or any pair of edges meets, using the same wrap-around edges and endpoint-inclusive tests.
    ''' An empty polyline, or a logged exception, returns False.
    ''' </summary>
    Public Function PolygonContainsOrIntersectPolyline(polygon As List(Of unEdPoint), polyline As List(Of unEdPoint)) As Boolean
        Try
            Dim index2 As Integer
            For i As Integer = 0 To polyline.Count - 1
                If PointInPolygon(polygon, polyline(i)) Then Return True
            Next

            Dim i2 As unEdPoint = New unEdPoint()
            Dim index As Integer
            For i As Integer = 0 To polygon.Count - 1
                index = i + 1
                If i = polygon.Count - 1 Then index = 0

                For i1 As Integer = 0 To polyline.Count - 1
                    index2 = i1 + 1
                    If i1 = polyline.Count - 1 Then index2 = 0

                    If IntersectionOfTwoLines(polygon(i), polygon(index), polyline(i1), polyline(index2), i2, True, True) Then Return True
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("unEdMath:PolygonContainsOrIntersectPolyline", ex, "", "unEd")
        End Try

        Return False
    End Function
    '___7.4.2011
    'if the feature is whole inside of polygon, returns true
    Public Function PolygonContainsFeature(polygon As List(Of unEdPoint), polygon_extends As IExtends, graphic_object As IGraphicObject, Optional boolWholeFeatureIsInside As Boolean = True) As Boolean
        ' Tests the feature's vertices against the polygon with a GDI+ Region. Coordinates are
        ' shifted by the smaller of the two extents' minima and scaled by 100 into integer Points,
        ' so the test works at 0.01 resolution on offsets from that corner rather than on raw
        ' coordinates.
        Dim DejeVnutro As Boolean = False
        Try
            Dim xm_imense As Double = polygon_extends.Xmin
            Dim ym_imense As Double = polygon_extends.Ymin
            If xm_imense > graphic_object.Extends.Xmin Then xm_imense = graphic_object.Extends.Xmin
            If ym_imense > graphic_object.Extends.Ymin Then ym_imense = graphic_object.Extends.Ymin
            Dim bod_imense(polygon.Count - 1) As Point
            For i As Integer = 0 To bod_imense.Length - 1
                bod_imense(i).X = CInt(100.0 * (polygon(i).X - xm_imense))
                bod_imense(i).Y = CInt(100.0 * (polygon(i).Y - ym_imense))
            Next
            Dim polybod_dej_imense As New Drawing2D.GraphicsPath()
            polybod_dej_imense.AddPolygon(bod_imense)
            Dim oblast1_dej_imense As New Region(polybod_dej_imense)
            Dim bod_cp As Point
            For i As Integer = 0 To graphic_object.Vertexes.Count - 1
                bod_cp.X = CInt(100.0 * (graphic_object.Vertexes(i).X - xm_imense))
                bod_cp.Y = CInt(100.0 * (graphic_object.Vertexes(i).Y - ym_imense))
                DejeVnutro = oblast1_dej_imense.IsVisible(bod_cp)
                ' With boolWholeFeatureIsInside, the scan stops at the first vertex outside and
                ' returns False; otherwise it reports the last vertex tested, so True means every
                ' vertex was inside. Without it, the first vertex inside returns True. A feature
                ' with no vertices returns False.
                If boolWholeFeatureIsInside Then
                    If DejeVnutro = False Then Exit For
                Else
                    If DejeVnutro Then Exit For
                End If
            Next
            oblast1_dej_imense.Dispose()
            polybod_dej_imense.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdMath:PolygonContainsFeature", ex, "", "unEd")
        End Try
        Return DejeVnutro
    End Function
    ''' <summary>
    ''' Single-point version of the same Region test. The shift corner is the minimum X and Y of the
    ''' polygon's own vertices, and the point is shifted and scaled the same way, at 0.01
    ''' resolution. An empty polygon throws on polygon(0); the exception is logged and False is
    ''' returned.
    ''' </summary>
    Public Function IsInsideRegion(vertex As unEdPoint, polygon As List(Of unEdPoint), regionType As enumGraphicObjectType) As Boolean
        'find minimum of vertexes
        'because imense are int, the precision is lost when int
        Dim DejeVnutro As Boolean = False
        Try
            Dim xm_imense As Double = polygon(0).X
            Dim ym_imense As Double = polygon(0).Y
            'find minimal coordinates for imense
            For i = 0 To polygon.Count - 1
                If xm_imense > polygon(i).X Then xm_imense = polygon(i).X
                If ym_imense > polygon(i).Y Then ym_imense = polygon(i).Y
            Next
            'prepare imense polygon
            Dim bod_imense(polygon.Count - 1) As Point
            For i As Integer = 0 To bod_imense.Length - 1
                bod_imense(i).X = CInt(100.0 * (polygon(i).X - xm_imense))
                bod_imense(i).Y = CInt(100.0 * (polygon(i).Y - ym_imense))
            Next
            'create a full polygon imense
            Dim polybod_dej_imense As New Drawing2D.GraphicsPath()
            polybod_dej_imense.AddPolygon(bod_imense)
            Dim oblast1_dej_imense As New Region(polybod_dej_imense)
            Dim bod_cp As Point
            bod_cp.X = CInt(100.0 * (vertex.X - xm_imense))
            bod_cp.Y = CInt(100.0 * (vertex.Y - ym_imense))
            DejeVnutro = oblast1_dej_imense.IsVisible(bod_cp)
            oblast1_dej_imense.Dispose()
            polybod_dej_imense.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdMath:PolygonContainsFeature", ex, "", "unEd")
        End Try
        Return DejeVnutro
    End Function

    '___3.1.2012
    Public Function IsInsideRegion(int_point As Point, array_int_points As Point(), regionType As enumGraphicObjectType) As Boolean
        ' Integer-coordinate test that builds the shape from regionType. enumPolygon needs at
        ' least three points; BOX and ELLIPSE take the rectangle spanned by the first two points
        ' as opposite corners. Any other type, or too few points, leaves the path Nothing and
        ' returns False.
        Dim DejeVnutro As Boolean = False
        Try
            Dim oblast1_dej_imense As Drawing2D.GraphicsPath = Nothing
            Select Case regionType
                Case enumGraphicObjectType.enumPolygon
                    If array_int_points.Length > 2 Then
                        oblast1_dej_imense = New Drawing2D.GraphicsPath()
                        oblast1_dej_imense.AddPolygon(array_int_points)
                    End If
                Case enumGraphicObjectType.BOX, enumGraphicObjectType.ELLIPSE
                    If array_int_points.Length > 1 Then
                        oblast1_dej_imense = New Drawing2D.GraphicsPath()
                        Dim rr As Rectangle = Rectangle.FromLTRB(array_int_points(0).X, array_int_points(0).Y, array_int_points(1).X, array_int_points(1).Y)
                        If regionType = enumGraphicObjectType.BOX Then
                            oblast1_dej_imense.AddRectangle(rr)
                        ElseIf regionType = enumGraphicObjectType.ELLIPSE Then
                            oblast1_dej_imense.AddEllipse(rr)
                        End If
                    End If
            End Select

            If Not IsNothing(oblast1_dej_imense) Then
                Dim region_temp As New Region(oblast1_dej_imense)
                DejeVnutro = region_temp.IsVisible(int_point)
                region_temp.Dispose()
                oblast1_dej_imense.Dispose()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IsInsideRegion", ex, "", "unEd")
        End Try
        Return DejeVnutro
    End Function

    '__________________________________________
    Public Function PointInRectBounds(ByVal P As List(Of unEdPoint), ByVal b As unEdPoint) As Boolean
        ' Returns True only when b lies strictly between P(0) and P(1) on both axes, in either
        ' corner order, so a point on the rectangle's border returns False. Fewer than two points
        ' return False.
        PointInRectBounds = False
        Try
            If P.Count > 1 Then
                If (P(0).X < b.X AndAlso b.X < P(1).X) OrElse (P(0).X > b.X AndAlso b.X > P(1).X) Then
                    If (P(0).Y < b.Y AndAlso b.Y < P(1).Y) OrElse (P(0).Y > b.Y AndAlso b.Y > P(1).Y) Then
                        PointInRectBounds = True
                        Exit Function
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointInRectBounds", ex, "", "unEd")
        End Try
    End Function

    '__________________________________________
    Public Function PointInPolygon(ByVal pol As List(Of unEdPoint), ByVal pt As unEdPoint) As Boolean
        Dim L As Integer
        Dim j As Integer
        Dim koef As Double
        Dim inside_flag As Boolean
        PointInPolygon = False
        inside_flag = False
        Try
            ' Even-odd ray test: a horizontal ray from pt toward +X toggles inside_flag at each
            ' edge it crosses. If the list repeats its first vertex at the end, the copy is
            ' dropped. j trails i, so the first edge tested is the closing one from the last
            ' vertex to the first. An empty list throws on pol(0) and returns False after logging.
            L = pol.Count
            If pol(0).X = pol(pol.Count - 1).X AndAlso pol(0).Y = pol(pol.Count - 1).Y Then
                L = pol.Count - 1
            End If
            j = L - 1

            For i = 0 To L - 1
                ' An edge counts only when pt.Y lies in the half-open range from the edge's lower
                ' Y to its upper Y. So a ray through a vertex is counted once, and horizontal
                ' edges never count.
                If ((pol(i).Y <= pt.Y AndAlso pt.Y < pol(j).Y) OrElse (pol(j).Y <= pt.Y AndAlso pt.Y < pol(i).Y)) Then
                    If (pol(j).Y - pol(i).Y) <> 0 Then
                        koef = (pt.Y - pol(i).Y) / (pol(j).Y - pol(i).Y)
                        ' The crossing must lie strictly to the right of pt, at the edge's X for
                        ' pt.Y. For the square (0,0), (10,0), (10,10), (0,10) and pt (5,5), the
                        ' edge at X = 0 lies left of pt and the edge at X = 10 lies right, so
                        ' there is one toggle and pt is inside.
                        If (pt.X < (pol(i).X + (pol(j).X - pol(i).X) * koef)) Then
                            inside_flag = Not inside_flag
                        End If
                    End If
                End If
                j = i
            Next
            PointInPolygon = inside_flag
        Catch ex As Exception
            GlobalWriteError("unEdMath:PointInPolygon", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when pt is inside the polygon and farther than min_dist from its border;
    ''' the border distance includes the closing edge through is_polygon. A point exactly min_dist
    ''' away counts as not fully inside.
    ''' </summary>
    Friend Function PointFullyInPolygon(ByVal pol As List(Of unEdPoint), ByVal pt As unEdPoint, ByVal min_dist As Double) As Boolean
        Dim point_is_in_polygon As Boolean = PointInPolygon(pol, pt)
        If point_is_in_polygon Then
            Dim temp As New unEdPoint()
            Dim distance_pt_to_polyline As Double = PointToPolylineDistance(pol, pt, temp, True)
            If Math.Abs(distance_pt_to_polyline) <= min_dist Then point_is_in_polygon = False
        End If
        Return point_is_in_polygon
    End Function

    '____________________________________________________________________________
    Private Structure structPointOnLinePosition
        Dim pt As unEdPoint
        Dim distance As Double
        Dim position As Integer
    End Structure

    '_______________________________________________21.10.2010
    'vraci uhol pripadne smernik usecky ktery je uhlom primky od pocatku vuci kde je osa X
    Public Function AngleOfLine(ByVal AB As List(Of unEdPoint), ByVal StartIndex As Integer, Optional ByVal IsForFont As Boolean = False) As Double
        AngleOfLine = 0.0
        Try
            ' Only StartIndex < Count is checked, but StartIndex + 1 must also exist. A StartIndex
            ' pointing at the last vertex throws, is logged and returns 0.
            If StartIndex < AB.Count Then
                If IsForFont Then
                    ' CInt(True) is -1 in VB, so the font mode passes -1 and every nonzero test in
                    ' Inner_AngleOfLine selects the font branches.
                    AngleOfLine = Inner_AngleOfLine(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y, CInt(IsForFont))
                Else
                    ' Without IsForFont the result is the direction from vertex StartIndex to
                    ' vertex StartIndex + 1, in degrees counterclockwise from +X, in [0, 360).
                    AngleOfLine = Inner_AngleOfLine_Smernice(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:AngleOfLine", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' Point-array twin of the list version, with the same index rule and the same two angle modes.
    ''' </summary>
    Public Function AngleOfLine(ByVal AB As Point(), ByVal StartIndex As Integer, Optional ByVal IsForFont As Boolean = False) As Double
        AngleOfLine = 0.0
        Try
            If StartIndex < AB.Length Then
                If IsForFont Then
                    AngleOfLine = Inner_AngleOfLine(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y, CInt(IsForFont))
                Else
                    AngleOfLine = Inner_AngleOfLine_Smernice(AB(StartIndex).X, AB(StartIndex).Y, AB(StartIndex + 1).X, AB(StartIndex + 1).Y)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:AngleOfLine", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' Angle in degrees of the line through (x1,y1) and (x2,y2), using 0.001 as the tolerance for
    ''' treating a difference as zero. With IsForFont = 0 it is the direction of the vector from the
    ''' second point to the first, counterclockwise from +X: (0,0) to (10,10) gives 225 and (0,10)
    ''' to (10,0) gives 135. With a nonzero IsForFont, both directions of a line give the same
    ''' value, from 0 to 90 or from 270 up to 360: 45 for either direction of (0,0)-(10,10), and 315
    ''' for (0,10)-(10,0).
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
                    ' With x1 > x2 and Y within tolerance the line is horizontal, pointing toward
                    ' -X, and both modes return 0.
                    If Math.Abs(y1 - y2) < tolerance Then
                        a = 0.0
                    Else
                        a = (2 * Math.PI) - Math.Atan(deltaY / deltaX)
                    End If
                End If
            Else
                ' Nearly vertical line: 90 when the first point has the larger Y. Otherwise the
                ' result is 270, or 90 again in font mode, and coincident points give 0.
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
            GlobalWriteError("unEdMath:Inner_AngleOfLine", ex, "", "unEd")
        End Try
        Return (a * (180 / Math.PI))
    End Function
    '_______________________________________________11.02.2011
    Private Function Inner_AngleOfLine_Smernice(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        ' Direction from (x1,y1) to (x2,y2) in degrees counterclockwise from +X, in [0, 360). It
        ' starts from the slope convention of Inner_SmernicePrimky: 0 (vertical) gives 90 or 270
        ' by the sign of the Y change, NaN (horizontal) gives 0 or 180 by the X change, and
        ' otherwise the acute angle |atan(slope)| is placed in its quadrant. (0,0) to (-3,3) has
        ' slope -1 and acute angle 45, with X falling and Y rising, so the result is 180 - 45 =
        ' 135. Coincident points take the vertical branch and give 270.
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
            GlobalWriteError("unEdMath:Inner_AngleOfLine_Smernice", ex, "", "unEd")
        End Try
        Return uhol
    End Function

    ''' <summary>
    ''' Unsigned angle at pb between pb-pa and pb-pc, in degrees, from the law of cosines, rounded
    ''' to 0.1, so it lies between 0 and 180. pa (1,0), pb (0,0), pc (0,1) give sides 1, 1 and sqrt
    ''' 2, a cosine of 0 and an angle of 90. When pa or pc coincides with pb, the division gives NaN
    ''' rather than an exception, and NaN is returned.
    ''' </summary>
    Friend Function GetAngleBetweenThreePoints(ByVal pa As unEdPoint, ByVal pb As unEdPoint, ByVal pc As unEdPoint) As Double
        Dim UhelVB As Double = 0.0
        Try
            Dim StranaA = Math.Sqrt((Math.Pow(pa.X - pb.X, 2)) + (Math.Pow(pa.Y - pb.Y, 2)))
            Dim StranaB = Math.Sqrt((Math.Pow(pc.X - pb.X, 2)) + (Math.Pow(pc.Y - pb.Y, 2)))
            Dim StranaC = Math.Sqrt((Math.Pow(pa.X - pc.X, 2)) + (Math.Pow(pa.Y - pc.Y, 2)))
            UhelVB = Math.Acos((Math.Pow(StranaA, 2) + Math.Pow(StranaB, 2) - Math.Pow(StranaC, 2)) / (2 * StranaA * StranaB)) * (180 / Math.PI)
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetAngleBetweenThreePoints", ex, "", "unEd")
        End Try
        Return Math.Round(UhelVB, 1)
    End Function
    ''' <summary>
    ''' Oriented turn at pb, built from the two travel directions: 180 - direction(pa to pb) +
    ''' direction(pb to pc), folded into 0 to 360. Going straight gives 180. pa (0,0), pb (1,0) and
    ''' pc (1,1), a left turn, give 180 - 0 + 90 = 270; pc (1,-1) gives 180 + 270 = 450, folded to
    ''' 90.
    ''' </summary>
    Friend Function GetAngleBetweenThreePoints_Oriented(ByVal pa As unEdPoint, ByVal pb As unEdPoint, ByVal pc As unEdPoint) As Double
        Dim angle As Double = 0.0
        Try

            Dim angle1 As Double = Inner_AngleOfLine_Smernice(pa.X, pa.Y, pb.X, pb.Y)
            Dim angle2 As Double = Inner_AngleOfLine_Smernice(pb.X, pb.Y, pc.X, pc.Y)

            'nasledny vypocet funguje kladny smer je prava ruka je proti smeru hod. ciferniku
            angle = 180 - angle1 + angle2
            If angle < 0 Then angle += 360
            If angle < 0 Then angle += 360
            If angle > 360 Then angle -= 360
            If angle > 360 Then angle -= 360

        Catch ex As Exception
            GlobalWriteError("unEdMath:GetAngleBetweenThreePoints_Oriented", ex, "", "unEd")
        End Try
        Return angle
    End Function

    '___5. 9.2010
    'vypocita dlzku lomenej ciary zadamnej vrozhmi
    Public Function LengthOfPolyline(ByVal arrPoints As Point()) As Double
        ' Sum of the 2D segment lengths; fewer than two points give 0.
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
            GlobalWriteError("unEdMath:LengthOfPolyline", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' enumPolygon length is the open vertex chain, so the closing edge counts only if the list repeats
    ''' the first vertex. BOX gives the perimeter of the two corners. ELLIPSE uses (pi/2)(a + b +
    ''' sqrt(2(a^2 + b^2))), which gives 2*pi*r for a circle. Unlisted types return Nothing, which
    ''' is 0.0 for Double.
    ''' </summary>
    Public Function LengthOfPolyline(graphic_object As IGraphicObject) As Double
        Select Case graphic_object.Type
            Case enumGraphicObjectType.POINT, enumGraphicObjectType.enumMarker, enumGraphicObjectType.enumText
                Return 0.0
            Case enumGraphicObjectType.UsekObjekt
                ' UsekObjekt, LINESTRING3D, GRIP and enumPolygon all go through the list overload,
                ' which measures in 2D, so Z differences never add to these lengths.
                Return LengthOfPolyline(graphic_object.Vertexes, 0, graphic_object.Vertexes.Count - 1)
            Case enumGraphicObjectType.LINESTRING3D, enumGraphicObjectType.GRIP
                Return LengthOfPolyline(graphic_object.Vertexes, 0, graphic_object.Vertexes.Count - 1)
            Case enumGraphicObjectType.enumPolygon
                Return LengthOfPolyline(graphic_object.Vertexes, 0, graphic_object.Vertexes.Count - 1)
            Case enumGraphicObjectType.BOX
                ' Perimeter from two opposite corners: corners (0,0) and (4,3) give 2*4 + 2*3 =
                ' 14.
                Return (2 * Math.Abs(graphic_object.Vertexes(0).X - graphic_object.Vertexes(1).X)) + (2 * Math.Abs(graphic_object.Vertexes(0).Y - graphic_object.Vertexes(1).Y))
            Case enumGraphicObjectType.ELLIPSE
                Dim A As Double = Math.Abs(graphic_object.Vertexes(0).X - graphic_object.Vertexes(1).X) / 2
                Dim B As Double = Math.Abs(graphic_object.Vertexes(0).Y - graphic_object.Vertexes(1).Y) / 2
                ' Semi-axes of 3 and 1 give (pi/2)(4 + sqrt 20), about 13.31.
                Return (Math.PI / 2) * (A + B + Math.Sqrt(2 * (A ^ 2 + B ^ 2)))
        End Select
        Return Nothing
    End Function
    Public Function LengthOfPolyline(ByVal arrPoints As List(Of unEdPoint)) As Double
        Return LengthOfPolyline(arrPoints, 0, arrPoints.Count - 1)
    End Function
    ''' <summary>
    ''' Length of the vertex run from start_index to end_index. The range must satisfy 0 &lt;=
    ''' start_index &lt; end_index &lt; Count; otherwise 0 is returned, as it is for lists with
    ''' fewer than two points. For (0,0), (10,0), (10,10), indexes 1 to 2 give 10.
    ''' </summary>
    Public Function LengthOfPolyline(ByVal arrPoints As List(Of unEdPoint), start_index As Integer, end_index As Integer) As Double
        LengthOfPolyline = 0.0
        Try
            If arrPoints.Count > 1 AndAlso start_index < end_index AndAlso start_index > -1 AndAlso end_index < arrPoints.Count Then
                Dim actual_distance As Double = 0.0
                For i As Integer = start_index To end_index - 1
                    actual_distance = PointToPointDistance(arrPoints(i), arrPoints(i + 1))
                    LengthOfPolyline += actual_distance
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:LengthOfPolyline", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' Average fall per unit of 2D length. Each segment contributes its slope T = (Z_i - Z_i+1)/S
    ''' weighted by its length S, so for segments of nonzero length each term is just that segment's
    ''' Z drop. A segment of zero length adds nothing. Z falling from 10 to 4 over 30 units gives
    ''' 0.2. A rising line gives a negative value, and fewer than two vertices or a zero total
    ''' length give 0.
    ''' </summary>
    Friend Function SlopeOfPolyline(ListOfPoints As List(Of unEdPoint)) As Double
        Dim tilt As Double = 0.0
        Try
            If ListOfPoints.Count > 1 Then
                Dim PocetLP As Integer = ListOfPoints.Count - 2

                Dim S(0 To PocetLP) As Double
                Dim T(0 To PocetLP) As Double
                Dim u As Double
                For I As Integer = 0 To PocetLP
                    S(I) = PointToPointDistance(ListOfPoints(I), ListOfPoints(I + 1))
                    If S(I) <> 0 Then
                        T(I) = (ListOfPoints(I).Z - ListOfPoints(I + 1).Z) / S(I)
                    Else
                        T(I) = 0.0
                    End If
                    u = T(I) * S(I)
                    tilt += u
                Next
                Dim Output As Double = S.Sum
                If Output <> 0 Then
                    tilt /= Output
                Else
                    tilt = 0.0
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:SlopeOfPolyline", ex, "", "unEd")
        End Try
        Return tilt
    End Function

#Region "IntersectionOfTwoPolylines"
    ''' <summary>
    ''' Collects all points where a segment of first_list meets a segment of second_list, endpoints
    ''' included, testing the segments pair by pair. temp_point is reused by every test, so each hit
    ''' is copied into a new unEdPoint before it is stored. List.Contains, which uses unEdPoint's
    ''' Equals, decides what counts as a repeat. Parallel and collinear segments never report a
    ''' point.
    ''' </summary>
    Public Function IntersectionOfTwoPolylines(first_list As List(Of unEdPoint), second_list As List(Of unEdPoint)) As List(Of unEdPoint)
        Dim intersections As New List(Of unEdPoint)
        Try
            Dim temp_point As New unEdPoint
            Dim numStartA As Integer = first_list.Count - 2
            Dim numStartB As Integer = second_list.Count - 2
            For i As Integer = 0 To numStartA
                For j As Integer = 0 To numStartB
                    If IntersectionOfTwoLines(first_list(i), first_list(i + 1), second_list(j), second_list(j + 1), temp_point) Then
                        Dim s As New unEdPoint(temp_point.X, temp_point.Y, temp_point.Z)
                        If Not intersections.Contains(s) Then intersections.Add(s)
                    End If
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoPolylines:List(Of unEdPoint)", ex, "", "unEd")
        End Try
        Return intersections
    End Function
    ''' <summary>
    ''' Same pairwise test, filling the caller's intersect_list (cleared first) and recording in
    ''' first_list_indexes the first_list segment of each stored point. first_list_indexes is only
    ''' appended to, so it lines up with intersect_list only when it arrives empty. Both lists must
    ''' already exist.
    ''' </summary>
    Public Sub IntersectionOfTwoPolylines(first_list As List(Of unEdPoint), second_list As List(Of unEdPoint), ByRef intersect_list As List(Of unEdPoint), ByRef first_list_indexes As List(Of Integer))
        Try
            intersect_list.Clear()
            Dim temp_point As New unEdPoint
            Dim numStartA As Integer = first_list.Count - 2
            Dim numStartB As Integer = second_list.Count - 2
            For i As Integer = 0 To numStartA
                For j As Integer = 0 To numStartB
                    If IntersectionOfTwoLines(first_list(i), first_list(i + 1), second_list(j), second_list(j + 1), temp_point) Then
                        Dim s As New unEdPoint(temp_point.X, temp_point.Y, temp_point.Z)
                        If Not intersect_list.Contains(s) Then
                            intersect_list.Add(s)
                            first_list_indexes.Add(i)
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoPolylines", ex, "", "unEd")
        End Try
    End Sub

    '___10.5.2010
    'na zaklade 4 bodov (ktore definuju 2 primky) urci ich priesecnik, odlisny algoritmus POINT
    Public Function IntersectionOfTwoLines(ByVal LineA() As Point, ByVal LineB() As Point, ByRef intersect_point As Point, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        ' The array overloads read only elements 0 and 1 of LineA and LineB. intersect_point is
        ' written only on success; it is rounded to integers with CInt here and to Single in the
        ' PointF overloads.
        IntersectionOfTwoLines = False
        Dim intersectx As Double, intersecty As Double
        Try
            IntersectionOfTwoLines = Inner_IntersectionOfTwoLines(LineA(0).X, LineA(0).Y, LineA(1).X, LineA(1).Y, LineB(0).X, LineB(0).Y, LineB(1).X, LineB(1).Y, intersectx, intersecty, including_vertexes, is_line_segment)
            If IntersectionOfTwoLines Then
                intersect_point.X = CInt(intersectx)
                intersect_point.Y = CInt(intersecty)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:Point()", ex, "", "unEd")
        End Try
    End Function
    Public Function IntersectionOfTwoLines(ByVal LineA() As PointF, ByVal LineB() As PointF, ByRef intersect_point As PointF, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        IntersectionOfTwoLines = False
        Dim intersectx As Double, intersecty As Double
        Try
            IntersectionOfTwoLines = Inner_IntersectionOfTwoLines(LineA(0).X, LineA(0).Y, LineA(1).X, LineA(1).Y, LineB(0).X, LineB(0).Y, LineB(1).X, LineB(1).Y, intersectx, intersecty, including_vertexes, is_line_segment)
            If IntersectionOfTwoLines Then
                intersect_point.X = CSng(intersectx)
                intersect_point.Y = CSng(intersecty)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:PointF()", ex, "", "unEd")
        End Try
    End Function
    Public Function IntersectionOfTwoLines(ByVal LineA0 As PointF, LineA1 As PointF, LineB0 As PointF, LineB1 As PointF, ByRef intersect_point As PointF, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        IntersectionOfTwoLines = False
        Dim intersectx As Double, intersecty As Double
        Try
            IntersectionOfTwoLines = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, intersectx, intersecty, including_vertexes, is_line_segment)
            If IntersectionOfTwoLines Then
                intersect_point.X = CSng(intersectx)
                intersect_point.Y = CSng(intersecty)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:PointF", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' After X and Y are set, Z is interpolated from LineA when both of its endpoints have nonzero
    ''' Z; otherwise it is taken from LineB under the same rule. When neither line qualifies,
    ''' intersect_point keeps its previous Z.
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
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:unEdPoint", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' This overload passes intersect_point.X and .Y straight to the inner routine as ByRef
    ''' arguments. So whenever the lines are not parallel they receive the intersection of the
    ''' infinite lines, even when the segments miss and False is returned. Z is filled only on
    ''' success, as in the unEdPoint overload.
    ''' </summary>
    Public Function IntersectionOfTwoLines(LineA As List(Of unEdPoint), LineB As List(Of unEdPoint), ByRef intersect_point As unEdPoint, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        IntersectionOfTwoLines = False
        Try
            IntersectionOfTwoLines = Inner_IntersectionOfTwoLines(LineA(0).X, LineA(0).Y, LineA(1).X, LineA(1).Y, LineB(0).X, LineB(0).Y, LineB(1).X, LineB(1).Y, intersect_point.X, intersect_point.Y, including_vertexes, is_line_segment)
            If IntersectionOfTwoLines Then
                If Not FillPointZValue(LineA(0), LineA(1), intersect_point) Then
                    FillPointZValue(LineB(0), LineB(1), intersect_point)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:IntersectionOfTwoLines:List(Of unEdPoint)", ex, "", "unEd")
        End Try
    End Function
#End Region

    'start1x=sL1_X1   start1y=sL1_Y1  end1x=sL1_X2  end1y=sL1_Y2  start2x=sL2_X1  start2y=sL2_Y1  end2x=sL2_X2  end2y=sL2_Y2
    Private Function Inner_IntersectionOfTwoLines(ByVal start1x As Double, ByVal start1y As Double, ByVal end1x As Double, ByVal end1y As Double, ByVal start2x As Double, ByVal start2y As Double, ByVal end2x As Double, ByVal end2y As Double, ByRef intersectx As Double, ByRef intersecty As Double, Optional ByVal including_vertexes As Boolean = True, Optional ByVal is_line_segment As Boolean = True) As Boolean
        Inner_IntersectionOfTwoLines = False
        'intersection X of y1
        Try
            Dim Na As Double = (end1x - start1x) * (end2y - start2y) - (end1y - start1y) * (end2x - start2x)
            If Na = 0 Then Return False

            Dim Ua As Double = ((start1y - start2y) * (end2x - start2x) - (start1x - start2x) * (end2y - start2y)) / Na
            Dim Ub As Double = ((start1y - start2y) * (end1x - start1x) - (start1x - start2x) * (end1y - start1y)) / Na

            ' The outputs are written whenever the lines are not parallel, before the segment test
            ' decides the result. (0,0)-(4,4) against (0,4)-(4,0) gives Na = -32, Ua = Ub = 0.5
            ' and the point (2,2).
            intersectx = Math.Round(start1x + Ua * (end1x - start1x), 3)
            intersecty = Math.Round(start1y + Ua * (end1y - start1y), 3)

            ' With is_line_segment False, any crossing of the infinite lines is accepted.
            ' Otherwise including_vertexes chooses the range: the closed range [0,1] on both
            ' lines, where touching at an endpoint counts, or the open range (0,1), where it does
            ' not.
            If Not is_line_segment Then
                Inner_IntersectionOfTwoLines = True
            Else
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
            GlobalWriteError("unEdMath:Inner_IntersectionOfTwoLines", ex, "", "unEd")
        End Try
        Return Inner_IntersectionOfTwoLines
    End Function
    '
    '___4 Mar 09
    Private Function Inner_IntersectionOfTwoLineSegments(ByVal L1_X1 As Double, ByVal L1_Y1 As Double _
                                                  , ByVal L1_X2 As Double, ByVal L1_Y2 As Double _
                                                  , ByVal L2_X1 As Double, ByVal L2_Y1 As Double _
                                                  , ByVal L2_X2 As Double, ByVal L2_Y2 As Double _
                                                  , ByRef x As Double, ByVal y As Double) As Boolean
        ' Variant that tests segments only. A, B and C, D are the direction vectors of segment 1
        ' and segment 2; R is the position along segment 2 and S the position along segment 1, and
        ' a hit needs both in [0, 1]. Segment (0,0)-(4,0) against (1,-1)-(1,1) gives R = 0.5, S =
        ' 0.25 and x = 1.
        Inner_IntersectionOfTwoLineSegments = False
        Try


            Dim A As Double = L1_X2 - L1_X1
            Dim B As Double = L1_Y2 - L1_Y1
            Dim C As Double = L2_X2 - L2_X1
            Dim D As Double = L2_Y2 - L2_Y1


            If (C * B - D * A) <> 0.0 Then
                Dim R As Double = (A * (L2_Y1 - L1_Y1) + B * (L1_X1 - L2_X1)) / (C * B - D * A)
                Dim S As Double = (C * (L1_Y1 - L2_Y1) + D * (L2_X1 - L1_X1)) / (D * A - C * B)

                Inner_IntersectionOfTwoLineSegments = ((R >= 0) And (R <= 1) And (S >= 0) And (S <= 1))

                If Inner_IntersectionOfTwoLineSegments Then
                    x = Math.Round(L1_X1 + S * A, 3)
                    y = Math.Round(L1_Y1 + S * B, 3)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_IntersectionOfTwoLineSegments", ex, "", "unEd")
        End Try
        Return Inner_IntersectionOfTwoLineSegments
    End Function
    ''' <summary>
    ''' Returns True when line_start and line_end match, within 0.1, two neighbouring vertices of
    ''' the polygon in either order. Only the first vertex within 0.1 of line_start is examined.
    ''' line_end is compared with that vertex's previous vertex and then its next one, both wrapping
    ''' around the list, and the wrap skips a repeated closing vertex. In the closed square (0,0),
    ''' (10,0), (10,10), (0,10), (0,0), the segment (0,0)-(0,10) matches vertex 0, whose previous
    ''' vertex is index 3, so the result is True.
    ''' </summary>
    Friend Function IsLineSegmentPartOfPolygonBorder(line_start As unEdPoint, line_end As unEdPoint, polygon_vertexes As List(Of unEdPoint)) As Boolean
        IsLineSegmentPartOfPolygonBorder = False
        Dim reci As Integer = polygon_vertexes.Count - 1   'pocet bodov polygonu
        Dim index As Integer = 0
        For i As Integer = 0 To reci
            If PointToPointDistance(line_start, polygon_vertexes(i)) < 0.1 Then
                If i = 0 Then
                    If PointToPointDistance(polygon_vertexes(0), polygon_vertexes(reci)) < 0.1 Then index = reci - 1 Else index = reci
                Else
                    index = i - 1
                End If
                If PointToPointDistance(line_end, polygon_vertexes(index)) < 0.1 Then
                    IsLineSegmentPartOfPolygonBorder = True
                    Exit For
                Else
                    If i = reci Then
                        If PointToPointDistance(polygon_vertexes(0), polygon_vertexes(reci)) < 0.1 Then index = 1 Else index = 0
                    Else
                        index = i + 1
                    End If
                    If PointToPointDistance(line_end, polygon_vertexes(index)) < 0.1 Then
                        IsLineSegmentPartOfPolygonBorder = True
                    End If
                    ' The loop ends after the first vertex that matches line_start, whether or not
                    ' line_end matched one of its neighbours.
                    Exit For
                End If
            End If
        Next i

    End Function
    'zmeni dlzku usecky,kontroluje iba smer, nekontroluje ci new_length je vacsia alebo mensia. 
    'takze trimovat ani predlzovat nemusi
    Public Function LineTrimOrExtend(line_p0 As unEdPoint, line_p1 As unEdPoint, new_length As Double) As unEdPoint
        ' Returns the point at distance new_length from line_p0 in the direction of line_p1, so
        ' the segment is shortened or lengthened. The result starts as a copy of line_p1, so its Z
        ' comes from line_p1, as does the unchanged coordinate when the line is parallel to an
        ' axis. p0 (0,0), p1 (3,4) and a length of 10 give an angle of 53.13 degrees and the point
        ' (6,8).
        Dim result_point As New unEdPoint(line_p1)
        Dim SM As Double = SmernicePrimky(line_p0, line_p1)
        ' NaN marks a horizontal segment, so only X changes, by new_length toward line_p1. 0 marks
        ' a vertical segment or coincident points; Y then moves down unless line_p1 is above
        ' line_p0.
        If Double.IsNaN(SM) Then
            If line_p1.X > line_p0.X Then
                result_point.X = line_p0.X + new_length
            Else
                result_point.X = line_p0.X - new_length
            End If
        ElseIf SM = 0 Then
            If line_p1.Y > line_p0.Y Then
                result_point.Y = line_p0.Y + new_length
            Else
                result_point.Y = line_p0.Y - new_length
            End If
        Else
            Dim krok1 As Double = 0.0
            ' V is the acute angle of the slope. The two comparisons place it in the quadrant of
            ' line_p1 relative to line_p0, as in Inner_AngleOfLine_Smernice.
            Dim V As Double = (Math.Abs(Math.Atan(SM)) * (180 / Math.PI))
            If line_p0.X < line_p1.X Then
                If line_p0.Y < line_p1.Y Then
                    krok1 = V
                Else
                    krok1 = 360 - V
                End If
            Else
                If line_p0.Y < line_p1.Y Then
                    krok1 = 180 - V
                Else
                    krok1 = 180 + V
                End If
            End If
            krok1 = krok1 * (Math.PI / 180)
            result_point.X = line_p0.X + new_length * Math.Cos(krok1)
            result_point.Y = line_p0.Y + new_length * Math.Sin(krok1)
        End If
        Return result_point
    End Function

    ''' <summary>
    ''' Returns a new vertex list whose 2D length is new_length, changing the end of the polyline
    ''' or, with is_from_start False, its start. A length within 0.01 of the current one returns a
    ''' deep copy. Lengthening moves only the last vertex along its segment. Shortening keeps the
    ''' vertices up to the cut and ends with a point on the segment where the length reaches
    ''' new_length.
    ''' </summary>
    Public Function AdjustPolylineLength(line_vertexes As List(Of unEdPoint), new_length As Double, Optional is_from_start As Boolean = True) As List(Of unEdPoint)
        Dim result_list As List(Of unEdPoint) = Nothing
        Dim orginal_length As Double = LengthOfPolyline(line_vertexes)
        If Math.Abs(new_length - orginal_length) < 0.01 Then   'rovnake
            result_list = GetHardCopyOfListOfVertexes(line_vertexes)
        Else
            Dim access_index As Integer = 0
            Dim partial_length As Double = 0.0
            ' Lengthening: the copy is reversed when the start is the end to move, the last
            ' segment is stretched by the difference with LineTrimOrExtend, and the copy is
            ' reversed back. Lengthening (0,0), (10,0), (10,10) to 25 turns the last segment's 10
            ' into 15, giving the end (10,15). The list needs at least two vertices.
            If orginal_length < new_length Then 'liniu predlzujem
                result_list = GetHardCopyOfListOfVertexes(line_vertexes)
                If Not is_from_start Then result_list.Reverse()
                access_index = result_list.Count - 1                   'index posleneho bodu polilinie
                partial_length = PointToPointDistance(result_list(access_index - 1), result_list(access_index))          'dlzka usecky medzi koncovymi 2 bodmy polilinie
                Dim temp_point As unEdPoint = LineTrimOrExtend(result_list(access_index - 1), result_list(access_index), partial_length + (new_length - orginal_length)) 'predlzena usecka
                result_list.RemoveAt(access_index)
                result_list.Add(temp_point)

                If Not is_from_start Then result_list.Reverse()

            Else 'liniu skracam
                orginal_length = 0.0
                result_list = New List(Of unEdPoint)
                If Not is_from_start Then line_vertexes.Reverse()
                result_list.Add(line_vertexes(0))
                access_index = line_vertexes.Count - 2 'posledny vnutorny uzol
                For i As Integer = 0 To access_index
                    partial_length = PointToPointDistance(line_vertexes(i), line_vertexes(i + 1))
                    If orginal_length + partial_length > new_length Then
                        Dim point_on_line As unEdPoint = PointOnLineSegmentByDistance(line_vertexes(i), line_vertexes(i + 1), new_length - orginal_length)
                        result_list.Add(point_on_line)
                        orginal_length = new_length
                    Else
                        result_list.Add(line_vertexes(i + 1))
                        orginal_length += partial_length
                    End If
                    If Math.Abs(new_length - orginal_length) < 0.01 Then
                        Exit For
                    End If
                Next i
                If Not is_from_start Then result_list.Reverse()
                If Not is_from_start Then line_vertexes.Reverse()
            End If
        End If

        Return result_list
    End Function

#Region "RamerDouglasPeukerAlgorithm"
    ''' <summary>
    ''' Distance of point pt to the line (lineStart, lineEnd)
    ''' </summary>
    Private Function PerpendicularDistance(ByVal pt As unEdPoint, ByVal lineStart As unEdPoint, ByVal lineEnd As unEdPoint) As Double
        Dim dx As Double = lineEnd.X - lineStart.X
        Dim dy As Double = lineEnd.Y - lineStart.Y

        'Normalise
        Dim mag As Double = Math.Sqrt(dx * dx + dy * dy)
        If mag > 0.0 Then
            dx /= mag : dy /= mag
        End If

        Dim pvx As Double = pt.X - lineStart.X
        Dim pvy As Double = pt.Y - lineStart.Y

        'Get dot product (project pv onto normalized direction)
        Dim pvdot As Double = dx * pvx + dy * pvy

        'Scale line direction vector
        Dim dsx As Double = pvdot * dx
        Dim dsy As Double = pvdot * dy

        'Subtract this from pv
        Dim ddx As Double = pvx - dsx
        Dim ddy As Double = pvy - dsy
        Return Math.Sqrt(ddx * ddx + ddy * ddy)
    End Function
#End Region
    Friend Sub RamerDouglasPeucker(ByVal InputListOfPoints As List(Of unEdPoint), ByVal epsilon As Double, ByRef OutputListOfPoints As List(Of unEdPoint))
        If InputListOfPoints.Count > 2 Then
            ' Find the point with the maximum distance
            Dim dmax As Double = 0.0
            Dim dtemp As Double = 0.0
            Dim index As Integer = 0
            Dim end_index As Integer = InputListOfPoints.Count - 1
            For i As Integer = 1 To end_index - 1
                dtemp = PerpendicularDistance(InputListOfPoints(i), InputListOfPoints(0), InputListOfPoints(end_index))
                If dtemp > dmax Then
                    index = i
                    dmax = dtemp
                End If
            Next

            ' If max distance is greater than epsilon, recursively simplify
            If dmax > epsilon Then
                ' Recursive call
                Dim RecResults1 As New List(Of unEdPoint)
                Dim RecResults2 As New List(Of unEdPoint)
                Dim MinArr0 As List(Of unEdPoint) = InputListOfPoints.Take(index + 1).ToList()
                Dim MinArr1 As List(Of unEdPoint) = InputListOfPoints.Skip(index).ToList()
                If MinArr0.Count > 2 Then RamerDouglasPeucker(MinArr0, epsilon, RecResults1) Else RecResults1.AddRange(MinArr0)
                If MinArr1.Count > 2 Then RamerDouglasPeucker(MinArr1, epsilon, RecResults2) Else RecResults2.AddRange(MinArr1)

                ' Build the result list
                OutputListOfPoints.AddRange(RecResults1.Take(RecResults1.Count - 1))
                OutputListOfPoints.AddRange(RecResults2)

                If OutputListOfPoints.Count < 2 Then
                    OutputListOfPoints.Clear()
                End If
            Else
                ' Just return start and end points
                OutputListOfPoints.Clear()
                OutputListOfPoints.Add(InputListOfPoints(0))
                OutputListOfPoints.Add(InputListOfPoints(InputListOfPoints.Count - 1))
            End If
        End If
    End Sub

    Public Function CreateBufferVertexes(graphic_object As IGraphicObject, BufferValue As Double) As List(Of unEdPoint)
        Return CreateBufferVertexes(graphic_object.Vertexes, graphic_object.Type, BufferValue)
    End Function
    Public Function CreateBufferVertexes(sVertexes As List(Of unEdPoint), sGOType As enumGraphicObjectType, BufferValue As Double) As List(Of unEdPoint)
        Dim new_polygon_vertexes As List(Of unEdPoint) = Nothing
        Try
            Select Case sGOType
                Case enumGraphicObjectType.POINT, enumGraphicObjectType.enumMarker, enumGraphicObjectType.enumText
                    new_polygon_vertexes = Inner_CreateBufferVertexes_Point(sVertexes, BufferValue)
                Case enumGraphicObjectType.UsekObjekt, enumGraphicObjectType.GRIP
                    new_polygon_vertexes = Inner_CreateBufferVertexes_Polyline(sVertexes, BufferValue)
                Case enumGraphicObjectType.BOX
                    new_polygon_vertexes = Inner_CreateBufferVertexes_Rectangle(sVertexes, BufferValue)
                Case enumGraphicObjectType.ELLIPSE
                    new_polygon_vertexes = Inner_CreateBufferVertexes_Ellipse(sVertexes, BufferValue)
                Case enumGraphicObjectType.enumPolygon
                    new_polygon_vertexes = Inner_CreateBufferVertexes_Polygon(sVertexes, BufferValue)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdMath:CreateBufferVertexes", ex, "", "unEd")
        End Try
        Return new_polygon_vertexes
    End Function
    Private Function Inner_CreateBufferVertexes_Point(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Dim new_point_vertexes As List(Of unEdPoint) = Nothing
        Try
            GetPointsOf_ELLIPSE(sVertexes(0), BufferValue, BufferValue, 0.0, new_point_vertexes)
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Point", ex, "", "unEd")
        End Try
        Return new_point_vertexes
    End Function
    Private Function Inner_CreateBufferVertexes_Polyline(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Dim new_polygon_vertexes As List(Of unEdPoint) = Nothing
        Try
            If sVertexes.Count = 2 Then
                If PointToPointDistance(sVertexes(0), sVertexes(1)) > 0.0 Then
                    new_polygon_vertexes = New List(Of unEdPoint)
                    Dim temp_list As List(Of unEdPoint) = Nothing
                    ArcOfHalfCircleOnTheEndOfLineSegment(sVertexes(0), sVertexes(1), BufferValue, temp_list, 7)
                    For i As Integer = 0 To temp_list.Count - 1
                        new_polygon_vertexes.Add(temp_list(i))
                    Next
                    ArcOfHalfCircleOnTheEndOfLineSegment(sVertexes(1), sVertexes(0), BufferValue, temp_list, 7)
                    For i As Integer = 0 To temp_list.Count - 1
                        new_polygon_vertexes.Add(temp_list(i))
                    Next
                End If
            ElseIf sVertexes.Count > 2 Then
                Dim temp_list As List(Of unEdPoint) = Nothing
                Dim end_index As Integer
                OffsetPolyLine(sVertexes, BufferValue, temp_list)
                If temp_list IsNot Nothing AndAlso temp_list.Count > 0 Then
                    new_polygon_vertexes = New List(Of unEdPoint)
                    end_index = temp_list.Count - 1
                    For i As Integer = 0 To end_index
                        new_polygon_vertexes.Add(temp_list(i))
                    Next
                    Dim half_circle_vertexes As List(Of unEdPoint) = Nothing
                    end_index = sVertexes.Count - 1
                    ArcOfHalfCircleOnTheEndOfLineSegment(sVertexes(end_index - 1), sVertexes(end_index), BufferValue, half_circle_vertexes, 7)
                    end_index = half_circle_vertexes.Count - 1 - 1
                    For i As Integer = 1 To end_index
                        new_polygon_vertexes.Add(half_circle_vertexes(i))
                    Next
                    sVertexes.Reverse()
                    OffsetPolyLine(sVertexes, BufferValue, temp_list)
                    sVertexes.Reverse()
                    end_index = temp_list.Count - 1
                    For i As Integer = 0 To end_index
                        new_polygon_vertexes.Add(temp_list(i))
                    Next
                    ArcOfHalfCircleOnTheEndOfLineSegment(sVertexes(1), sVertexes(0), BufferValue, half_circle_vertexes, 7)
                    end_index = half_circle_vertexes.Count - 1 - 1
                    For i As Integer = 1 To end_index
                        new_polygon_vertexes.Add(half_circle_vertexes(i))
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Polyline", ex, "", "unEd")
        End Try
        Return new_polygon_vertexes
    End Function
    Private Function Inner_CreateBufferVertexes_Rectangle(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Dim new_polygon_vertexes As List(Of unEdPoint) = Nothing
        Try
            new_polygon_vertexes = New List(Of unEdPoint)
            new_polygon_vertexes.Add(New unEdPoint(sVertexes(0).X - BufferValue, sVertexes(0).Y + BufferValue, 0))
            new_polygon_vertexes.Add(New unEdPoint(sVertexes(1).X + BufferValue, sVertexes(0).Y + BufferValue, 0))
            new_polygon_vertexes.Add(New unEdPoint(sVertexes(1).X + BufferValue, sVertexes(1).Y - BufferValue, 0))
            new_polygon_vertexes.Add(New unEdPoint(sVertexes(0).X - BufferValue, sVertexes(1).Y - BufferValue, 0))
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Rectangle", ex, "", "unEd")
        End Try
        Return new_polygon_vertexes
    End Function
    Private Function Inner_CreateBufferVertexes_Ellipse(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Dim new_polygon_vertexes As List(Of unEdPoint) = Nothing
        Try
            Dim centroid As unEdPoint = GetCentroidOfGraphicObject(sVertexes, enumGraphicObjectType.ELLIPSE)
            Dim osA As Double = BufferValue + (Math.Abs(sVertexes(0).X - sVertexes(1).X) / 2)
            Dim osB As Double = BufferValue + (Math.Abs(sVertexes(0).Y - sVertexes(1).Y) / 2)
            GetPointsOf_ELLIPSE(centroid, osA, osB, 0.0, new_polygon_vertexes)
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Ellipse", ex, "", "unEd")
        End Try
        Return new_polygon_vertexes
    End Function

    Private Function Inner_CreateBufferVertexes_Polygon(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Return PerformBufferingOfPolygon(sVertexes, BufferValue)
    End Function
    Private Function Inner_CreateBufferVertexes_Polyline_OLD(graphic_object As clsGraphicObject, BufferValue As Double) As List(Of unEdPoint)
        'RECIT ak velkost spoja.width bude presahovat vzdalenost najblizsich lomovych bodov tak nastanu unanesne usecky
        '\\ v bodoch kde sa van stetie treba hlidat, ze ak bufferValue sa nastetie zo smernikami lomovych bodov, aby sa zaznamenavalo iba 
        '\\ jeden bod na vystupne ohraniceni
        Dim vystupny_polygon As List(Of unEdPoint) = Nothing
        Try
            Dim num_stopsA As Integer = graphic_object.Vertexes.Count - 1
            Dim BodyPolyliniePaint(num_stopsA) As PointF

            For i As Integer = 0 To num_stopsA
                BodyPolyliniePaint(i).X = CSng(100 * (graphic_object.Vertexes(i).X - graphic_object.Extends.Xmin))
                BodyPolyliniePaint(i).Y = CSng(100 * (graphic_object.Vertexes(i).Y - graphic_object.Extends.Ymin))
            Next

            Dim PolyLinePen As New Pen(Color.Black, CSng(100 * (BufferValue)))
            PolyLinePen.StartCap = Drawing2D.LineCap.Round
            PolyLinePen.EndCap = Drawing2D.LineCap.Round
            PolyLinePen.LineJoin = Drawing2D.LineJoin.Round

            Dim Cestpolyline As New Drawing2D.GraphicsPath
            Select Case graphic_object.Type
                Case enumGraphicObjectType.UsekObjekt, enumGraphicObjectType.LINESTRING3D, enumGraphicObjectType.GRIP
                    Cestpolyline.AddLines(BodyPolyliniePaint)
                Case enumGraphicObjectType.POLYGON_NOT_USED
                    Cestpolyline.AddLines(BodyPolyliniePaint)
                Case enumGraphicObjectType.enumPolygon
                    Cestpolyline.AddPolygon(BodyPolyliniePaint)
                Case enumGraphicObjectType.BOX
                    Dim cr As RectangleF = RectangleF.FromLTRB(BodyPolyliniePaint(0).X, BodyPolyliniePaint(0).Y, BodyPolyliniePaint(1).X, BodyPolyliniePaint(1).Y)
                    Cestpolyline.AddRectangle(cr)
                Case enumGraphicObjectType.ELLIPSE
                    Dim cr As RectangleF = RectangleF.FromLTRB(BodyPolyliniePaint(0).X, BodyPolyliniePaint(0).Y, BodyPolyliniePaint(1).X, BodyPolyliniePaint(1).Y)
                    Cestpolyline.AddEllipse(cr)

            End Select


            Cestpolyline.Widen(PolyLinePen)
            Cestpolyline.Flatten(Nothing, 6)

            Dim loadPoints_bodyVoStvorze As PointF() = Cestpolyline.PathPoints

            Dim pointsArrange As List(Of PointF)
            If loadPoints_bodyVoStvorze.Length > 2 Then
                Dim vysl_a As Integer = loadPoints_bodyVoStvorze.Length - 1
                pointsArrange = New List(Of PointF)
                For i = 0 To vysl_a
                    pointsArrange.Add(loadPoints_bodyVoStvorze(i))
                    If Cestpolyline.PathTypes(i) > 127 Then
                        Exit For
                    End If
                Next

                '?? ak kruznica po kreslem vyplivne iba tolko bodov kolko je vertexov v polygone neznamena to, ze robit tuto servisku
                '?? nieje potrebne moze tam byt rovnake mnozstvo. ak nieje patrne ze je tuto koniec nech mi aspon napise ze preco?!"!!!
                Cestpolyline.Reset()
                Cestpolyline.Dispose()
                '??
                If BodyPolyliniePaint.Length <= 2 Then
                    'nemohol by som jednoducho dat continue pri v % podmienke??
                Else
                    Dim vysl_a1 As Integer = pointsArrange.Count - 1
                    Dim vzdialenostBodov As Double = PointToPointDistance(pointsArrange(0), pointsArrange(vysl_a1))
                    'IntersectionOfTwoLines spravi z dvoch bodov ktoré od seba nemajú rovnaký smernik jeden bod spoloný. tento.bodyPrieone
                    Dim bodyPrieseciku As PointF
                    For i As Integer = 0 To vysl_a1
                        Dim NextJ As Integer = i + 1
                        If NextJ > vysl_a1 Then
                            NextJ = 0
                            If vzdialenostBodov < 0.1 Then Exit For
                        End If
                        For j As Integer = 0 To vysl_a1
                            Dim NextI2 As Integer = j + 1
                            If NextI2 > vysl_a1 Then
                                NextI2 = 0
                                If vzdialenostBodov < 0.1 Then Exit For
                            End If
                            If (j <> i) AndAlso IntersectionOfTwoLines(pointsArrange(i), pointsArrange(NextJ), pointsArrange(j), pointsArrange(NextI2), bodyPrieseciku, True, False) = True Then
                                If pointsArrange.Contains(bodyPrieseciku) = False Then pointsArrange.Insert(NextJ, bodyPrieseciku)
                            End If
                        Next j
                    Next i

                    PolyLinePen.Width = CSng(95 * (BufferValue))
                    Cestpolyline = New Drawing2D.GraphicsPath()

                    Select Case graphic_object.Type
                        Case enumGraphicObjectType.UsekObjekt, enumGraphicObjectType.LINESTRING3D, enumGraphicObjectType.GRIP
                            Cestpolyline.AddLines(BodyPolyliniePaint)
                        Case enumGraphicObjectType.POLYGON_NOT_USED
                            Cestpolyline.AddLines(BodyPolyliniePaint)
                        Case enumGraphicObjectType.enumPolygon
                            Cestpolyline.AddPolygon(BodyPolyliniePaint)
                        Case enumGraphicObjectType.BOX
                            Dim cr As RectangleF = RectangleF.FromLTRB(BodyPolyliniePaint(0).X, BodyPolyliniePaint(0).Y, BodyPolyliniePaint(1).X, BodyPolyliniePaint(1).Y)
                            Cestpolyline.AddRectangle(cr)
                        Case enumGraphicObjectType.ELLIPSE
                            Dim cr As RectangleF = RectangleF.FromLTRB(BodyPolyliniePaint(0).X, BodyPolyliniePaint(0).Y, BodyPolyliniePaint(1).X, BodyPolyliniePaint(1).Y)
                            Cestpolyline.AddEllipse(cr)
                    End Select

                    Cestpolyline.Widen(PolyLinePen)
                    Cestpolyline.Flatten(Nothing, 6)

                    Dim HĺdamsaNeodstraneneusečky As New Region(Cestpolyline) 'a=startX b=startY
                    vysl_a1 = pointsArrange.Count - 1
                    For K As Integer = 0 To vysl_a1
                        If K < 0 Then K = 0
                        If K > vysl_a1 Then Exit For
                        If HĺdamsaNeodstraneneusečky.IsVisible(pointsArrange(K).X, pointsArrange(K).Y) Then
                            pointsArrange.RemoveAt(K) : K = -1 : vysl_a1 = pointsArrange.Count - 1
                            If vysl_a1 < 0 Then Exit For
                        End If
                    Next K
                End If

                If pointsArrange.Count > 0 Then
                    vystupny_polygon = New List(Of unEdPoint)
                    Dim vysl_a2 As Integer = pointsArrange.Count - 1
                    For K As Integer = 0 To vysl_a2
                        Dim bod_temp As PointF = pointsArrange(K)
                        Dim KolmicovnikuPovodne As New unEdPoint()
                        KolmicovnikuPovodne.X = graphic_object.Extends.Xmin + bod_temp.X / 100.0F
                        KolmicovnikuPovodne.Y = graphic_object.Extends.Ymin + bod_temp.Y / 100.0F
                        vystupny_polygon.Add(KolmicovnikuPovodne)
                    Next K
                End If
            End If
            Cestpolyline = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Polyline_OLD", ex, "", "unEd")
        End Try
        Return vystupny_polygon
    End Function
    Private Function Inner_CreateBufferVertexes_Polygon_OLD(sVertexes As List(Of unEdPoint), BufferValue As Double) As List(Of unEdPoint)
        Dim new_polygon_vertexes As New List(Of unEdPoint)
        Dim Borderdopredu As List(Of unEdPoint)
        Dim BorderBackPoint As List(Of unEdPoint)
        Dim pomocnePole() As unEdPoint
        Dim offsetPoint As New PointF
        Try
            Borderdopredu = New List(Of unEdPoint)
            Borderdopredu.Add(New unEdPoint())
            Borderdopredu.Add(New unEdPoint())
            BorderBackPoint = New List(Of unEdPoint)
            BorderBackPoint.Add(New unEdPoint())
            BorderBackPoint.Add(New unEdPoint())
            offsetPoint.Y = CSng(BufferValue)
            offsetPoint.X = CSng(BufferValue)
            Dim A As Integer = sVertexes.Count - 1
            Dim ax2 As Integer = 2 * (A - 1) + 2

            ReDim pomocnePole(ax2 - 1)
            Dim stepAx2 As Integer = 0
            For i As Integer = 0 To A - 1
                Dim Cvector = ((AngleOfLine(sVertexes, i) * Math.PI) / 180)
                offsetPoint.X = CSng(BufferValue)
                pomocnePole(stepAx2) = ShiftPointOverAndAlongVector(sVertexes(i), offsetPoint, Cvector)

                offsetPoint.X = CSng(-BufferValue)
                pomocnePole(stepAx2 + 1) = ShiftPointOverAndAlongVector(sVertexes(i + 1), offsetPoint, Cvector)
                stepAx2 += 2
            Next

            A = pomocnePole.Length - 1
            stepAx2 = 1 : new_polygon_vertexes.Add(New unEdPoint())
            For i As Integer = 0 To A - 3 Step 2
                Borderdopredu(0) = pomocnePole(i)
                Borderdopredu(1) = pomocnePole(i + 1)
                BorderBackPoint(0) = pomocnePole(i + 2)
                BorderBackPoint(1) = pomocnePole(i + 3)

                new_polygon_vertexes.Add(New unEdPoint())
                IntersectionOfTwoLines(Borderdopredu, BorderBackPoint, new_polygon_vertexes(stepAx2), True, False)
                stepAx2 += 1
            Next

            new_polygon_vertexes(0) = pomocnePole(0)
            new_polygon_vertexes.Add(New unEdPoint())

            new_polygon_vertexes(new_polygon_vertexes.Count - 1) = pomocnePole(pomocnePole.Length - 1)
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_CreateBufferVertexes_Polygon_OLD", ex, "", "unEd")
        End Try

        Return new_polygon_vertexes
    End Function
#Region "GetRectBox"
    '___10.01.2010
    'Paints a box around  a graphical object
    'Ostava ubezat x,y od 1 a vysku a sirku o 2 <-- preco asi???? nema byt o 3(2+1), kvoli rozdielnym algoritmom?
    Public Function GetBoundingRectangle(ByRef arrPoints As Point()) As Rectangle
        Try
            If arrPoints.Length > 0 Then
                Dim boxP1 As Point = arrPoints(0)
                boxP1.X -= 1 : boxP1.Y -= 1
                Dim boxP2 As Point = arrPoints(0)
                boxP2.X += 1 : boxP2.Y += 1
                If arrPoints.Length > 1 Then
                    For i As Integer = 0 To arrPoints.Length - 1
                        If boxP1.X > arrPoints(i).X Then boxP1.X = arrPoints(i).X
                        If boxP1.Y > arrPoints(i).Y Then boxP1.Y = arrPoints(i).Y
                        If boxP2.X < arrPoints(i).X Then boxP2.X = arrPoints(i).X
                        If boxP2.Y < arrPoints(i).Y Then boxP2.Y = arrPoints(i).Y
                    Next
                End If
                Return Rectangle.FromLTRB(boxP1.X, boxP1.Y, boxP2.X, boxP2.Y)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetBoundingRectangle", ex, "", "unEd")
        End Try
    End Function
    Public Function GetBoundingBox(ByRef pl As IEnumerable(Of Point)) As Rectangle
        If pl.Count = 0 Then Return CType(Nothing, System.Drawing.Rectangle)

        Dim boundingBoxX1 = From v1 In pl Order By v1.X
        Dim boundingBoxX2 = From v2 In pl Order By v2.Y

        Dim x1 As Integer = boundingBoxX1.First().X
        Dim x2 As Integer = boundingBoxX1.Last().X
        Dim y1 As Integer = boundingBoxX2.First().Y
        Dim y2 As Integer = boundingBoxX2.Last().Y

        Dim bound = New Rectangle(x1, y1, (x2 - x1), (y2 - y1))

        Return bound
    End Function
    Public Function GetRectBounds(arrVertextes As List(Of unEdPoint)) As List(Of unEdPoint)
        'the rectangle computed from arrVertextes A().x B().y BodDole().x 
        'a = xOd
        'b = yOd
        'c = xDo
        'd = yDo
        Dim BodyVyplne As List(Of unEdPoint) = Nothing
        Try
            If arrVertextes.Count > 0 Then
                BodyVyplne = New List(Of unEdPoint)
                '???this lines need to be clarified (no body uses the arrangement of idexes of BodyVyplne (if the polygon is drawed than the cod is working only When .add(x(0))
                '___  
                BodyVyplne.Add(New unEdPoint(arrVertextes(0)))
                BodyVyplne.Add(New unEdPoint(arrVertextes(0)))
                '___  
                If arrVertextes.Count > 1 Then
                    Dim BodTemp As New unEdPoint()
                    For b As Integer = 1 To arrVertextes.Count - 1
                        BodTemp.Copy(BodyVyplne(0))
                        If BodTemp.X > arrVertextes(b).X Then BodTemp.X = arrVertextes(b).X
                        If BodTemp.Y < arrVertextes(b).Y Then BodTemp.Y = arrVertextes(b).Y
                        BodyVyplne(0).Copy(BodTemp)
                        BodTemp.Copy(BodyVyplne(1))
                        If BodTemp.X < arrVertextes(b).X Then BodTemp.X = arrVertextes(b).X
                        If BodTemp.Y > arrVertextes(b).Y Then BodTemp.Y = arrVertextes(b).Y
                        BodyVyplne(1).Copy(BodTemp)
                    Next b
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetBoundingRectangle", ex, "", "unEd")
        End Try
        Return BodyVyplne
    End Function
#End Region
    '_________________________________________16.2.2010 
    'returns the point with the minimal coordinates of the vertexes
    Public Function GetMinCoorPoint(arrVertextes As List(Of unEdPoint)) As unEdPoint
        Dim MinCoorPnt As unEdPoint = Nothing
        Try
            If arrVertextes.Count > 0 Then
                MinCoorPnt = New unEdPoint(arrVertextes(0).X, arrVertextes(0).Y, 0)
                For b As Integer = 0 To arrVertextes.Count - 1
                    If MinCoorPnt.X > arrVertextes(b).X Then MinCoorPnt.X = arrVertextes(b).X
                    If MinCoorPnt.Y > arrVertextes(b).Y Then MinCoorPnt.Y = arrVertextes(b).Y
                Next b
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetMinCoorPoint", ex, "", "unEd")
        End Try
        Return MinCoorPnt
    End Function
    '__________________________________________5.Apr 09
    Public Function GetCentroidOfGraphicObject(graphic_object As IGraphicObject) As unEdPoint
        Return GetCentroidOfGraphicObject(graphic_object.Vertexes, graphic_object.Type)
    End Function
    ''' <summary>
    ''' The rules depend on the type. UsekObjekt uses its midpoint for 2 vertices and the point at
    ''' half its length for more, and that can be Nothing for a zero-length line. LINESTRING3D and
    ''' GRIP use the midpoint of the first and last vertex without Z. BOX and ELLIPSE use the center
    ''' of the two corners. Other types return a default point.
    ''' </summary>
    Public Function GetCentroidOfGraphicObject(sVertexes As List(Of unEdPoint), type As enumGraphicObjectType) As unEdPoint
        Dim result_point As New unEdPoint() 'stred pre danu vzdialenost
        Try
            Select Case type
                Case enumGraphicObjectType.POINT, enumGraphicObjectType.enumMarker, enumGraphicObjectType.enumText
                    result_point.Copy(sVertexes(0))
                Case enumGraphicObjectType.UsekObjekt
                    If sVertexes.Count = 2 Then
                        result_point.X = (sVertexes(0).X + sVertexes(1).X) / 2
                        result_point.Y = (sVertexes(0).Y + sVertexes(1).Y) / 2
                        result_point.Z = (sVertexes(0).Z + sVertexes(1).Z) / 2
                    ElseIf sVertexes.Count > 2 Then
                        Dim temp_index As Integer = 0
                        result_point = PointOnPolylineFromDistance(sVertexes, 50.0, temp_index, True)
                    End If
                Case enumGraphicObjectType.LINESTRING3D, enumGraphicObjectType.GRIP
                    result_point.X = (sVertexes(0).X + sVertexes(sVertexes.Count - 1).X) / 2
                    result_point.Y = (sVertexes(0).Y + sVertexes(sVertexes.Count - 1).Y) / 2
                Case enumGraphicObjectType.enumPolygon
                    result_point = CentroidOfPolygon(sVertexes)
                Case enumGraphicObjectType.BOX, enumGraphicObjectType.ELLIPSE
                    result_point.X = (sVertexes(0).X + sVertexes(1).X) / 2
                    result_point.Y = (sVertexes(0).Y + sVertexes(1).Y) / 2
                    result_point.Z = (sVertexes(0).Z + sVertexes(1).Z) / 2
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetCentroidOfGraphicObject", ex, "", "unEd")
        End Try
        Return result_point
    End Function
    Public Sub MoveGraphicObjectUsingCentroid(ByRef feature As IFeature, to_point As unEdPoint)
        Try
            Dim gr As IGraphicObject = feature.GraphicObject
            Dim centroid As unEdPoint = GetCentroidOfGraphicObject(gr)
            Dim temp_vertexes As List(Of unEdPoint) = gr.Vertexes
            Dim temp_point As New unEdPoint()
            For i As Integer = 0 To temp_vertexes.Count - 1
                temp_point.Copy(temp_vertexes.Item(i))
                temp_point.X = temp_point.X + (to_point.X - centroid.X)
                temp_point.Y = temp_point.Y + (to_point.Y - centroid.Y)
                temp_vertexes.Item(i).Copy(temp_point)
            Next
            gr.Vertexes = temp_vertexes
            gr.ExtendsRefresh()
            feature.GraphicObject = gr
        Catch ex As Exception
            GlobalWriteError("unEdMath:MoveGraphicObjectUsingCentroid", ex, "", "unEd")
        End Try
    End Sub
    '___5.11.2009
    Public Function ShiftPointOverAndAlongVector(origin As unEdPoint, offset As PointF, vector_angle As Double) As unEdPoint
        Dim result_point As New unEdPoint
        Inner_ShiftPointOverAndAlongVector(origin.X, origin.Y, offset.X, offset.Y, vector_angle, result_point.X, result_point.Y)
        Return result_point
    End Function
    Public Function ShiftPointOverAndAlongVector(origin As Point, offset As Point, vector_angle As Double) As Point
        Dim result_point As New Point()
        Dim shiftedx As Double = origin.X
        Dim shiftedY As Double = origin.Y
        Inner_ShiftPointOverAndAlongVector(origin.X, origin.Y, offset.X, offset.Y, vector_angle, shiftedx, shiftedY)
        result_point.X = CInt(shiftedx)
        result_point.Y = CInt(shiftedY)
        Return result_point
    End Function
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
                z = (180 * Math.Atan2(offY, offX)) / Math.PI
            End If

            z = (z * Math.PI) / 180
            Dim uhol As Double = (z + vector_angle) '1 PI = 180 stupnov
            Dim posunX As Double = r * Math.Cos(uhol)
            Dim posunY As Double = r * Math.Sin(uhol)
            shiftedX = origX + posunX
            shiftedY = origY + posunY
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_ShiftPointAlongVectorOverAndAlogVector", ex, "", "unEd")
        End Try
    End Sub

    '___6.Apr 09
    'vypocita plochu vhodneho modulu polygon /box/ ellipse ... 
    Public Function AreaOfPolygon(graphic_object As IGraphicObject) As Double
        Select Case graphic_object.Type
            Case enumGraphicObjectType.enumPolygon
                Return AreaOfPolygon(graphic_object.Vertexes)
            Case enumGraphicObjectType.BOX
                Dim A As Double = Math.Abs(graphic_object.Vertexes(0).X - graphic_object.Vertexes(1).X)
                Dim B As Double = Math.Abs(graphic_object.Vertexes(0).Y - graphic_object.Vertexes(1).Y)
                Return A * B
            Case enumGraphicObjectType.ELLIPSE
                Dim A As Double = Math.Abs(graphic_object.Vertexes(0).X - graphic_object.Vertexes(1).X) / 2
                Dim B As Double = Math.Abs(graphic_object.Vertexes(0).Y - graphic_object.Vertexes(1).Y) / 2
                Return Math.PI * A * B
        End Select
        Return 0.0
    End Function
    Public Function AreaOfPolygon(sPoints As List(Of unEdPoint)) As Double
        Dim area As Double = 0
        Dim area_temp As Double = 0
        For i As Integer = 1 To sPoints.Count - 2
            area_temp = Area2(sPoints(0), sPoints(i), sPoints(i + 1))
            area += area_temp
        Next i
        Return (area / 2)
    End Function
    Public Function CentroidOfPolygon(sPoints As List(Of unEdPoint)) As unEdPoint
        Dim Centroid As New unEdPoint
        Try
            Dim aG As unEdPoint
            Dim minX As Double
            Dim maxX As Double
            Dim minY As Double
            Dim maxY As Double
            aG = New unEdPoint
            FindCG(sPoints.Count, sPoints, aG)
            minX = sPoints(0).X
            maxX = sPoints(0).X
            minY = sPoints(0).Y
            maxY = sPoints(0).Y
            For i As Integer = 1 To sPoints.Count - 1
                If sPoints(i).X < minX Then minX = sPoints(i).X
                If sPoints(i).X > maxX Then maxX = sPoints(i).X
                If sPoints(i).Y < minY Then minY = sPoints(i).Y
                If sPoints(i).Y > maxY Then maxY = sPoints(i).Y
            Next
            If (minX <= aG.X And aG.X <= maxX And minY <= aG.Y And aG.Y <= maxY) Then
                Centroid.X = aG.X
                Centroid.Y = aG.Y

            Else
                Centroid.X = 0.0
                Centroid.Y = 0.0
                For i As Integer = 0 To sPoints.Count - 1
                    Centroid.X = Centroid.X + sPoints(i).X
                    Centroid.Y = Centroid.Y + sPoints(i).Y
                Next i
                Centroid.X = Centroid.X / sPoints.Count
                Centroid.Y = Centroid.Y / sPoints.Count
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:CentroidOfPolygon", ex, "", "unEd")
        End Try
        Return Centroid
    End Function
    'Workaround to avoid numerical error for big polygons
    Private Sub FindCG(ByVal n As Long, sPoints As List(Of unEdPoint), ByRef CG As unEdPoint)
        Try
            Dim Aslide As Double = 0
            Dim ci As New unEdPoint()
            Dim ox As Double = 0.0
            Dim oy As Double = 0.0
            If sPoints.Count > 1000 Then
                ox = sPoints(0).X
                oy = sPoints(0).Y
            End If
            CG.X = 0.0
            CG.Y = 0.0
            For i As Integer = 1 To sPoints.Count - 2
                Centroid3(sPoints(0), sPoints(i), sPoints(i + 1), ci)
                Dim ak As Double = Area2(sPoints(0), sPoints(i), sPoints(i + 1))
                CG.X = CG.X + ak * (ci.X - 3 * ox)
                CG.Y = CG.Y + ak * (ci.Y - 3 * oy)
                Aslide += ak
            Next i

            If Aslide <> 0.0 Then
                CG.X = CG.X / (3 * Aslide) + ox
            End If
            If Aslide <> 0.0 Then
                CG.Y = CG.Y / (3 * Aslide) + oy
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:FindCG", ex, "", "unEd")
        End Try
    End Sub
    Private Sub Centroid3(p1 As unEdPoint, p2 As unEdPoint, p3 As unEdPoint, ByRef c As unEdPoint)
        c.X = p1.X + p2.X + p3.X
        c.Y = p1.Y + p2.Y + p3.Y
    End Sub
    Private Function Area2(ByVal a As unEdPoint, ByVal b As unEdPoint, ByVal c As unEdPoint) As Double
        Area2 = ((b.X - a.X) * (c.Y - a.Y)) - ((c.X - a.X) * (b.Y - a.Y))
    End Function

    Public Function IsTriangle(a As unEdPoint, b As unEdPoint, c As unEdPoint) As Boolean
        Dim T As Boolean = False
        Dim e As Double = 0.001 'min distance  1mm
        If PointToPointDistance(a, b) > e AndAlso PointToPointDistance(a, c) > e Then
            If a.X = b.X Then
                If a.X <> c.X Then T = True
            ElseIf a.X = c.X Then
                T = True
            Else
                Dim smb As Double = SmernicePrimky(a, b)
                Dim smc As Double = SmernicePrimky(a, c)
                T = (smb <> smc) AndAlso Not (Double.IsNaN(smb) AndAlso Double.IsNaN(smc))
            End If
        End If
        Return T
    End Function
    'INPUT : p1,p2,p3
    Public Function GetCenterPointOfTriangle(p1 As unEdPoint, p2 As unEdPoint, p3 As unEdPoint, Optional ByVal what_type As Integer = 0) As unEdPoint
        Dim center_point As unEdPoint = Nothing
        Try
            If IsTriangle(p1, p2, p3) Then
                Select Case what_type
                    Case 0
                        Inner_GetCentroidOfTriangle(p1, p2, p3, center_point)
                    Case 1
                        Inner_GetCircumcenterOfTriangle_ByIntersection(p1, p2, p3, center_point)
                End Select
            Else
                center_point = New unEdPoint(Double.NaN, Double.NaN, 0)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:GetCenterPointOfTriangle", ex, "", "unEd")
        End Try
        Return center_point
    End Function
    Private Sub Inner_GetCentroidOfTriangle(p1 As unEdPoint, p2 As unEdPoint, p3 As unEdPoint, ByRef cpt As unEdPoint)
        Try
            cpt = New unEdPoint((p1.X + p2.X + p3.X) / 3, (p1.Y + p2.Y + p3.Y) / 3, (p1.Z + p2.Z + p3.Z) / 3)
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_GetCircumcenterOfTriangle", ex, "", "unEd")
        End Try
    End Sub
    Private Sub Inner_GetCircumcenterOfTriangle_ByEquation(p1 As unEdPoint, p2 As unEdPoint, p3 As unEdPoint, ByRef cpt As unEdPoint)
        Try


            Dim ts As Double = p2.X * p2.X + p2.Y * p2.Y
            Dim xy1 As Double = (p1.X * p1.X + p1.Y * p1.Y - ts) / 2
            Dim xy2 As Double = (ts - p3.X * p3.X - p3.Y * p3.Y) / 2
            Dim d As Double = (p1.X - p2.X) * (p2.Y - p3.Y) - (p2.X - p3.X) * (p1.Y - p2.Y)

            If (Math.Abs(d) > 0.000001) Then

                d = 1 / d

                Dim X As Double = (xy1 * (p2.Y - p3.Y) - xy2 * (p1.Y - p2.Y)) * d
                Dim Y As Double = ((p1.X - p2.X) * xy2 - (p2.X - p3.X) * xy1) * d

                cpt = New unEdPoint(X, Y, 0.0)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_GetCircumcenterOfTriangle_ByEquation", ex, "", "unEd")
        End Try
    End Sub
    Private Sub Inner_GetCircumcenterOfTriangle_ByIntersection(p1 As unEdPoint, p2 As unEdPoint, p3 As unEdPoint, ByRef cpt As unEdPoint)
        Try
            Dim k1 As Double = SmernicePrimky(p1, p2)
            Dim m1 As New unEdPoint((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2, (p1.Z + p2.Z) / 2)

            Dim k2 As Double = SmernicePrimky(p2, p3)
            Dim m2 As New unEdPoint((p2.X + p3.X) / 2, (p2.Y + p3.Y) / 2, (p2.Z + p3.Z) / 2)

            Dim k3 As Double = 0.0
            Dim q1 As Double = 0.0
            If k1 = 0.0 Then
                k3 = 0.0
                q1 = m1.Y
            ElseIf Double.IsNaN(k1) Then
                k3 = Double.NaN
                q1 = m1.X
            Else
                k3 = -(1 / k1)
                q1 = m1.Y - (k3 * m1.X)
            End If

            Dim k4 As Double = 0.0
            Dim q2 As Double = 0.0
            If k2 = 0.0 Then
                k4 = 0.0
                q2 = m2.Y
            ElseIf Double.IsNaN(k2) Then
                k4 = Double.NaN
                q2 = m2.X
            Else
                k4 = -(1 / k2)
                q2 = m2.Y - (k4 * m2.X)
            End If

            Dim x As Double = Double.NaN
            Dim y As Double = Double.NaN

            If Double.IsNaN(k3) Then
                x = m1.X
                y = (k4 * x) + q2
            ElseIf Double.IsNaN(k4) Then
                x = m2.X
                y = (k3 * x) + q1
            ElseIf (k4 - k3) <> 0.0 Then
                x = (q1 - q2) / (k4 - k3)
                y = ((q1 * k4) - (q2 * k3)) / (k4 - k3)
            End If

            cpt = New unEdPoint(x, y, 0)
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_GetCircumcenterOfTriangle_ByIntersection", ex, "", "unEd")
        End Try
    End Sub
    Friend Function GetIndexOfVertexInTriangle(triangle As List(Of unEdPoint), vertex As unEdPoint) As Integer
        GetIndexOfVertexInTriangle = -1
        If PointToPointDistance(vertex, triangle(0)) < 0.1 Then
            GetIndexOfVertexInTriangle = 0
        ElseIf PointToPointDistance(vertex, triangle(1)) < 0.1 Then
            GetIndexOfVertexInTriangle = 1
        ElseIf PointToPointDistance(vertex, triangle(2)) < 0.1 Then
            GetIndexOfVertexInTriangle = 2
        End If
    End Function
    Friend Sub GetTheClosestPointOnTriangle(triangle As List(Of unEdPoint), pt As unEdPoint, ByRef cpt As unEdPoint)
        Dim tmp_cpt1 As New unEdPoint()
        Dim tmp_cpt2 As New unEdPoint()
        Dim tmp_cpt3 As New unEdPoint()
        Dim dist1 As Double = Math.Abs(PointToLineDistance(triangle(0), triangle(1), pt, tmp_cpt1))
        Dim dist2 As Double = Math.Abs(PointToLineDistance(triangle(1), triangle(2), pt, tmp_cpt2))
        Dim dist3 As Double = Math.Abs(PointToLineDistance(triangle(2), triangle(0), pt, tmp_cpt3))
        If dist1 < dist2 AndAlso dist1 < dist3 Then
            cpt.Copy(tmp_cpt1)
        ElseIf dist2 < dist1 AndAlso dist2 < dist3 Then
            cpt.Copy(tmp_cpt2)
        Else
            cpt.Copy(tmp_cpt3)
        End If
    End Sub
    ' ---------------------  Offset PolyLine      29.9.2010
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
            GlobalWriteError("unEdMath:OffsetPolyLine", ex, "", "unEd")
        End Try
    End Sub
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
            GlobalWriteError("unEdMath:OffsetPolyLine", ex, "", "unEd")
        End Try
    End Sub
    Public Sub OffsetPolyLine(vertexes As List(Of unEdPoint), offset As Double, ByRef offset_vertexes As List(Of unEdPoint))
        Try
            Inner_OffsetPolyLine(vertexes, offset, offset_vertexes)
        Catch ex As Exception
            GlobalWriteError("unEdMath:OffsetPolyLine", ex, "", "unEd")
        End Try
    End Sub

    Private Sub Inner_OffsetPolyLine(vertexes As List(Of unEdPoint), offset As Double, ByRef offset_vertexes As List(Of unEdPoint))
        Try
            offset = Math.Abs(offset)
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
                counter = offset_lines.Count - 4
                Dim stred_pos As Integer = 0
                For i As Integer = 0 To counter Step 2
                    If i = 0 Then
                        offset_vertexes.Add(offset_lines(i))
                    End If
                    If IntersectionOfTwoLines(offset_lines(i), offset_lines(i + 1), offset_lines(i + 2), offset_lines(i + 3), pnk_cp, True, True) Then
                        offset_vertexes.Add(New unEdPoint(pnk_cp))
                    Else
                        stred_pos = CInt(((i + 1) + 1) / 2)
                        Dim cesty_polygon As List(Of unEdPoint) = Nothing
                        ArcOfCirclePartAngleByThreePoints(offset_lines(i + 1), vertexes(stred_pos), offset_lines(i + 2), cesty_polygon, 7)
                        If cesty_polygon IsNot Nothing AndAlso cesty_polygon.Count > 0 Then
                            For ii As Integer = 0 To cesty_polygon.Count - 1
                                offset_vertexes.Add(cesty_polygon(ii))
                            Next
                        End If
                    End If
                    If i = counter Then
                        offset_vertexes.Add(offset_lines(i + 3))
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMath:Inner_OffsetPolyLine", ex, "", "unEd")
        End Try
    End Sub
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
            GlobalWriteError("unEdMath:Inner_OffsetLineSegment", ex, "", "unEd")
        End Try
    End Sub
    '________________________________________________7.2.2011
    Public Sub ShiftPolyline(ByRef arrPoints As Point(), ByVal axis_separation As Single) '<---rozsireni pnk3 od pnk2 a od pnk1 o value AxisSeparation

        Dim Partial_lineFrom(1) As Point
        Dim Partial_lineTo(1) As Point
        If arrPoints.Length < 2 Then Exit Sub
        Try
            Dim num_stops As Integer = arrPoints.Length - 1  'Bounds

            'we perform intersections only between neighbooring line segments
            'no need to try intersect each segment with each other
            Dim count_offset_pairs As Integer = 2 * (num_stops - 1) + 2
            Dim arr_offset_vertexes(count_offset_pairs - 1) As Point
            Dim pom_poz_x_2 As Integer = 0
            For i As Integer = 0 To num_stops - 1
                Dim angle As Double = AngleOfLine(arrPoints, i)
                If angle >= 360.0 Then angle = angle - 360.0
                Dim uhol As Double = (angle * Math.PI) / 180
                arr_offset_vertexes(pom_poz_x_2).X = CInt(arrPoints(i).X - (axis_separation * Math.Sin(uhol)))
                arr_offset_vertexes(pom_poz_x_2).Y = CInt(arrPoints(i).Y + (axis_separation * Math.Cos(uhol)))
                arr_offset_vertexes(pom_poz_x_2 + 1).X = CInt(arrPoints(i + 1).X - (axis_separation * Math.Sin(uhol)))
                arr_offset_vertexes(pom_poz_x_2 + 1).Y = CInt(arrPoints(i + 1).Y + (axis_separation * Math.Cos(uhol)))
                pom_poz_x_2 = pom_poz_x_2 + 2
            Next

            num_stops = UBound(arr_offset_vertexes)
            pom_poz_x_2 = 1
            For i As Integer = 0 To num_stops - 3 Step 2
                Partial_lineFrom(0) = arr_offset_vertexes(i)
                Partial_lineFrom(1) = arr_offset_vertexes(i + 1)
                Partial_lineTo(0) = arr_offset_vertexes(i + 2)
                Partial_lineTo(1) = arr_offset_vertexes(i + 3)
                IntersectionOfTwoLines(Partial_lineFrom, Partial_lineTo, arrPoints(pom_poz_x_2), True, False)
                pom_poz_x_2 = pom_poz_x_2 + 1
            Next i

            arrPoints(0) = arr_offset_vertexes(0)
            arrPoints(arrPoints.Length - 1) = arr_offset_vertexes(arr_offset_vertexes.Length - 1)
        Catch ex As Exception
            GlobalWriteError("unEdMath:ShiftPolyline", ex, "", "unEd")
        End Try
    End Sub

#Region "Arc of circle by 3 points"
    '___12.1.2011      
    'Scitacia algoritmus na ziskanie 3 bodov na kruznici ... bodovu kruznicu je mozne rozdelit na kruziny po 4 bodoch
    '- pripadne povedat 1 bod na kruznici, dalsie body na k je pomerom uhlov kruzivejUsecka
    Public Sub ArcOfCirclePartAngleByThreePoints(p_from As unEdPoint, p_center As unEdPoint, p_to As unEdPoint, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        Inner_ArcOfCirclePartAngleByThreePoints(p_from, p_center, p_to, arc_vertexes, point_count)
    End Sub
    Private Sub Inner_ArcOfCirclePartAngleByThreePoints(p_from As unEdPoint, p_center As unEdPoint, p_to As unEdPoint, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        If PointToPointDistance(p_from, p_to) > 0.0 Then
            Dim uhol_first As Double = Inner_AngleOfLine_Smernice(p_center.X, p_center.Y, p_from.X, p_from.Y)
            Dim uhol_last As Double = Inner_AngleOfLine_Smernice(p_center.X, p_center.Y, p_to.X, p_to.Y)
            Dim r As Double = PointToPointDistance(p_center, p_to)
            GetPointsOf_ARC(p_center, r, r, uhol_first, uhol_last, arc_vertexes, point_count)
        End If
    End Sub
#End Region

#Region "Arc of half circle on the end of line segment"
    'half circle on the end of line segment is used when drawing joins 
    '___11.1.2011
    Public Sub ArcOfHalfCircleOnTheEndOfLineSegment(p_from As unEdPoint, p_to As unEdPoint, offset As Double, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        Inner_ArcOfHalfCircleOnTheEndOfLineSegment(p_from, p_to, offset, arc_vertexes, point_count)
    End Sub
    Private Sub Inner_ArcOfHalfCircleOnTheEndOfLineSegment(p_from As unEdPoint, p_to As unEdPoint, offset As Double, ByRef arc_vertexes As List(Of unEdPoint), Optional point_count As Integer = 50)
        If PointToPointDistance(p_from, p_to) > 0.0 Then
            Dim SM As Double = SmernicePrimky(p_from, p_to)
            If SM = 0 Then
                If p_from.Y < p_to.Y Then
                    GetPointsOf_ARC(p_to, offset, offset, 0.0, 180.0, arc_vertexes, point_count)
                Else
                    GetPointsOf_ARC(p_to, offset, offset, 180.0, 0.0, arc_vertexes, point_count)
                End If
            ElseIf Double.IsNaN(SM) Then
                If p_from.X < p_to.X Then
                    GetPointsOf_ARC(p_to, offset, offset, 270.0, 90.0, arc_vertexes, point_count)
                Else
                    GetPointsOf_ARC(p_to, offset, offset, 90.0, 270.0, arc_vertexes, point_count)
                End If
            Else
                Dim alfa_uhol As Double = (Math.Abs(Math.Atan(SM)) * (180 / Math.PI))
                If p_from.X < p_to.X Then
                    If p_from.Y < p_to.Y Then
                        GetPointsOf_ARC(p_to, offset, offset, alfa_uhol - 90.0, alfa_uhol + 90.0, arc_vertexes, point_count)
                    Else
                        GetPointsOf_ARC(p_to, offset, offset, 270.0 - alfa_uhol, 90.0 - alfa_uhol, arc_vertexes, point_count)
                    End If
                Else
                    If p_from.Y < p_to.Y Then
                        GetPointsOf_ARC(p_to, offset, offset, 90.0 - alfa_uhol, 270.0 - alfa_uhol, arc_vertexes, point_count)
                    Else
                        GetPointsOf_ARC(p_to, offset, offset, alfa_uhol + 90.0, alfa_uhol - 90.0, arc_vertexes, point_count)
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Copy of vertexes, points of arc and ellipse"
    ''' <summary>
    ''' Builds a new list with a new unEdPoint from each source point, so edits of the copy leave the
    ''' source untouched.
    ''' </summary>
    Public Function GetHardCopyOfListOfVertexes(ByVal source_list As List(Of unEdPoint)) As List(Of unEdPoint)
        Dim l As New List(Of unEdPoint)
        For i As Integer = 0 To source_list.Count - 1
            l.Add(New unEdPoint(source_list.Item(i)))
        Next 'i
        Return l
    End Function

    ''' <summary>
    ''' point_count points from angle_start to angle_end (degrees, both ends included), anticlockwise
    ''' unless told otherwise; an arc whose start angle is larger wraps past 360. A point_count below
    ''' 3 is one point per 5 units of arc length, at least 4. The list is replaced, Z is 0.
    ''' </summary>
    Public Sub GetPointsOf_ARC(ByVal center As unEdPoint, ByVal width As Double, ByVal height As Double, _
                               ByVal angle_start As Double, ByVal angle_end As Double, _
                               ByRef sVertexes As List(Of unEdPoint), _
                               Optional ByVal point_count As Integer = 0, _
                               Optional ByVal is_anticlockwise As Boolean = True)
        Dim segment_angle As Double
        If is_anticlockwise Then
            segment_angle = If(angle_start > angle_end, (360 - angle_start) + angle_end, angle_end - angle_start)
        Else
            segment_angle = If(angle_start > angle_end, angle_end - angle_start, (360 - angle_start) + angle_end)
        End If
        If point_count < 3 Then
            point_count = CInt(Math.Abs(Math.PI * (width + height) * (segment_angle / 360)) / 5)
            If point_count < 4 Then point_count = 4
        End If
        Dim dAngle As Double = segment_angle / (point_count - 1)
        sVertexes = New List(Of unEdPoint)
        For i As Integer = 0 To point_count - 1
            Dim a As Double = (angle_start + i * dAngle) * Math.PI / 180
            sVertexes.Add(New unEdPoint(center.X + width * Math.Cos(a), center.Y + height * Math.Sin(a), 0.0))
        Next
    End Sub

    ''' <summary>
    ''' About 51 points of the ellipse around center, width and height acting as radii, turned by
    ''' angle (degrees); the last point lies near the first. The list is replaced, Z is 0.
    ''' </summary>
    Public Sub GetPointsOf_ELLIPSE(ByVal center As unEdPoint, ByVal width As Double, ByVal height As Double, ByVal angle As Double, _
                                   ByRef OutXY As List(Of unEdPoint))
        OutXY = New List(Of unEdPoint)()
        Dim pointCount As Integer = 50
        angle = angle * Math.PI / 180
        Dim sinVal As Double = Math.Sin(angle)
        Dim cosVal As Double = Math.Cos(angle)
        Dim t As Double = 0.0
        Dim step_ As Double = (Math.PI * 2) / pointCount
        Do
            Dim x As Double = width * Math.Cos(t)
            Dim y As Double = height * Math.Sin(t)
            OutXY.Add(New unEdPoint(center.X + x * cosVal + y * sinVal, center.Y - x * sinVal + y * cosVal, 0))
            t += step_
        Loop While t < Math.PI * 2 + step_ / 2
        OutXY.Reverse()
    End Sub
#End Region

#End Region

End Module
