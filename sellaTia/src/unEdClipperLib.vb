Imports sellaTia.TypeLib

''' <summary>
''' Converts editor points to Clipper integer points scaled by 1000, so coordinates keep three
''' decimals. Z is dropped and comes back as 0.
''' </summary>
Module unEdClipperLib
    '---------------------------------------------------------------------------------------------------
    ' Module      : unEdClipperLib
    ' DateTime    : 13.02.2018 08:21
    '---------------------------------------------------------------------------------------------------
#Region "Declarations"
    ''' <summary>
    ''' X = 1234.5678 becomes CLng(1234567.8) = 1234568 and returns as 1234.568. Changing this
    ''' changes the precision of every result and the meaning of buffer distances.
    ''' </summary>
    Private Const scale As Integer = 1000
#End Region

#Region "Clipping"
    ''' <summary>
    ''' Method returns clipped vertexes of two polylines
    ''' </summary>
    ''' <param name="subj_polyline"></param>
    ''' <param name="clip_polyline"></param>
    '''<returns></returns>
    ''' <remarks></remarks>
    Public Function PerformClippingOfTwoPolylines(ByVal subj_polyline As List(Of TypeLib.unEdPoint), ByVal clip_polyline As List(Of TypeLib.unEdPoint)) As List(Of List(Of TypeLib.unEdPoint))
        ' Splits subj_polyline at its crossings with clip_polyline. With n crossings, the result
        ' has n + 1 pieces, ordered by lstLength. The input list is modified in place. Returns an
        ' empty list when there is no crossing or on error.
        Try
            Dim lstPIndexes As New List(Of TypeLib.unEdPoint)
            Dim lstIndexes As New List(Of Integer)
            unEdMath.IntersectionOfTwoPolylines(subj_polyline, clip_polyline, lstPIndexes, lstIndexes)
            If Not lstIndexes.Count < 1 Then
                Dim lstLength As New List(Of Double)
                Dim count As Integer = lstIndexes.Count - 1
                Dim min_value As Double = 0
                For i As Integer = 0 To count
                    lstLength.Add(0)
                    ' lstLength(i) is the sort key used below to choose the next cut.
                    min_value = unEdMath.PointToPolylineDistance(subj_polyline, lstPIndexes(i), lstLength(i)) 'inicializace minimální vzdálenosti
                Next i
                Dim index As Integer = -1
                Dim index_prev As Integer = 0
                Dim m As Integer = 0
                Dim lstList As New List(Of List(Of TypeLib.unEdPoint))
                ' Each pass takes the crossing with the smallest lstLength. It then removes that
                ' crossing from all three lists at the same position m, so the lists stay aligned.
                ' The loop ends after the pass that started with one entry left.
                Do
                    count = lstIndexes.Count
                    If (count > 0) Then
                        count -= 1
                        index = lstIndexes(0)
                        min_value = lstLength(0)
                        Dim p As sellaTia.TypeLib.unEdPoint = lstPIndexes(0)
                        m = 0
                        For i As Integer = 0 To count
                            If (lstLength(i) < min_value) Then
                                min_value = lstLength(i)
                                index = lstIndexes(i)
                                p = lstPIndexes(i)
                                m = i
                            End If
                        Next i
                        '--- Získání vertexů vhodné pro ……………. z kterých se pak vyjmou vertexy…
                        Dim lstVertexes As New List(Of sellaTia.TypeLib.unEdPoint)
                        For i As Integer = index_prev To index
                            lstVertexes.Add(subj_polyline(i))
                        Next i
                        lstVertexes.Add(p)
                        lstList.Add(lstVertexes)
                        index_prev = index
                        ' The vertex at the cut index is overwritten with the crossing point. The
                        ' next piece starts at index_prev, so consecutive pieces share that point
                        ' exactly.
                        subj_polyline(index) = New sellaTia.TypeLib.unEdPoint(p.X, p.Y, p.Z)
                        lstIndexes.RemoveAt(m)
                        lstLength.RemoveAt(m)
                        lstPIndexes.RemoveAt(m)
                    End If
                Loop While count > 0
                ' The remainder from the last cut to the end forms the final piece.
                Dim lstVertexes2 As New List(Of sellaTia.TypeLib.unEdPoint)
                count = subj_polyline.Count - 1
                For i As Integer = index_prev To count
                    lstVertexes2.Add(subj_polyline(i))
                Next i
                lstList.Add(lstVertexes2)
                Return lstList
            End If
        Catch exVbNetCopy As Exception
            unEdMain.GlobalWriteError("unEdClipperLib:PerformClippingOfTwoPolylines", exVbNetCopy, "", "unEd")
        End Try
        Return New List(Of List(Of TypeLib.unEdPoint))
    End Function

    ''' <summary>
    ''' Method returns clipped vrtexes of two polylines - polygon and polyline. New vertexes of polyline on the contour 
    ''' </summary>
    ''' <param name="subj_polygon"></param>
    ''' <param name="clip_polyline"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PerformClippingOfPolygonAndPolyline(ByVal subj_polygon As List(Of TypeLib.unEdPoint), ByVal clip_polyline As List(Of TypeLib.unEdPoint)) As List(Of List(Of TypeLib.unEdPoint))
        ' Needs at least two crossings. The polygon is split by subtracting a corridor 0.1 wide on
        ' each side of the polyline. Result vertices near the polyline are then snapped back onto
        ' it, so the parts meet along the cut line. Returns an empty list on fewer crossings, an
        ' empty difference, or an error.
        Try
            Dim lstPIndexes As List(Of TypeLib.unEdPoint) = unEdMath.IntersectionOfTwoPolylines(subj_polygon, clip_polyline)
            If Not lstPIndexes.Count < 2 Then
                'obalka polygonu
                Dim buffer As Double = 0.1
                Dim obalka As List(Of TypeLib.unEdPoint) = unEdMath.CreateBufferVertexes(clip_polyline, enumGraphicObjectType.UsekObjekt, buffer)
                Dim res_polygons As List(Of List(Of TypeLib.unEdPoint)) = unEdClipperLib.PerformClippingOfTwoPolygons(subj_polygon, obalka, ClipperLib.ClipType.ctDifference)
                If (res_polygons.Count > 0) Then
                    Dim count As Integer = res_polygons.Count - 1
                    ' The tolerance is 2 * 0.1 = 0.2, so corridor vertices about one buffer width
                    ' from the line are caught.
                    buffer = 2 * buffer
                    Dim v As Integer = 0
                    For i As Integer = 0 To count
                        v = res_polygons(i).Count - 1
                        Dim p As TypeLib.unEdPoint
                        For j As Integer = 0 To clip_polyline.Count - 1
                            For k As Integer = 0 To v
                                If (unEdMath.PointToPointDistance(clip_polyline(j), res_polygons(i)(k), False) <= buffer) Then
                                    p = res_polygons(i)(k)
                                    p.X = clip_polyline(j).X
                                    p.Y = clip_polyline(j).Y
                                    res_polygons(i)(k) = p
                                End If
                            Next k
                        Next j
                        ' Crossing points are snapped after the polyline vertices. A vertex near
                        ' both ends up on the crossing point.
                        For j As Integer = 0 To lstPIndexes.Count - 1
                            For k As Integer = 0 To v
                                If (unEdMath.PointToPointDistance(lstPIndexes(j), res_polygons(i)(k), False) <= buffer) Then
                                    p = res_polygons(i)(k)
                                    p.X = lstPIndexes(j).X
                                    p.Y = lstPIndexes(j).Y
                                    res_polygons(i)(k) = p
                                End If
                            Next k
                        Next j
                    Next i
                    Return res_polygons
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdClipperLib:PerformClippingOfPolygonAndPolyline", ex, "", "unEd")
        End Try
        Return New List(Of List(Of TypeLib.unEdPoint))
    End Function

    ''' <summary>
    ''' Perform clipping opf two polygons, returns new polygons
    ''' </summary>
    ''' <param name="subj_polygon">
    ''' Subject polygon. 
    ''' When this parameter is null (Nothing) then it is treated as an empty polygon
    ''' </param>
    ''' <param name="clip_polygon">
    ''' Clip polygon. 
    ''' When this parameter is null (Nothing) then it is treated as an empty polygon
    ''' </param>
    ''' <param name="clip_type">
    ''' enumerator type of ClipperLib.ClipType, parameters: ClipType.ctDifference or ClipType.ctIntersection
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PerformClippingOfTwoPolygons(ByVal subj_polygon As List(Of TypeLib.unEdPoint),
                                                 ByVal clip_polygon As List(Of TypeLib.unEdPoint),
                                                 ByVal clip_type As ClipperLib.ClipType) As List(Of List(Of TypeLib.unEdPoint))
        ' Nothing for either polygon becomes an empty path in TransformList. Both inputs use the
        ' nonzero fill rule. The solution is a flat list of paths in scaled units, converted back
        ' below.
        Try
            Dim subj As List(Of ClipperLib.IntPoint) = TransformList(subj_polygon)
            Dim clip As List(Of ClipperLib.IntPoint) = TransformList(clip_polygon)

            ' Perform clipping
            Dim objClipper As New ClipperLib.Clipper
            Dim solution As New List(Of List(Of ClipperLib.IntPoint))
            ' 1. parameter: subject polygon, path is closed, set enddtype is closed polygon
            objClipper.AddPolygon(subj, ClipperLib.PolyType.ptSubject)
            ' 2. parameter: clip polygon, path is closed, set enddtype is closed polygon
            objClipper.AddPolygon(clip, ClipperLib.PolyType.ptClip)
            ' Perform clipping
            objClipper.Execute(clip_type, solution, ClipperLib.PolyFillType.pftNonZero, ClipperLib.PolyFillType.pftNonZero)
            '       (subj_polygon) ctDifference or ClipType.ctIntersection        (clip_polygon)
            Return TransformListOfList(solution)
        Catch exVbNetCopy As Exception
            unEdMain.GlobalWriteError("unEdClipperLib:PerformClippingOfTwoPolygons", exVbNetCopy, "", "unEd")
        End Try
        Return New List(Of List(Of TypeLib.unEdPoint))
    End Function

    ''' <summary>
    ''' Perform clipping of two polygons
    ''' </summary>
    ''' <param name="subj_polygons">
    ''' Subject polygons. 
    ''' When this parameter is null (Nothing) then an empty list is returned
    ''' </param>
    ''' <param name="clip_polygons">
    ''' Clip polygons. 
    ''' When this parameter is null (Nothing) then an empty list is returned
    ''' </param>
    ''' <param name="clip_type">
    ''' enumerator type of ClipperLib.ClipType, parameters: ClipType.ctDifference or ClipType.ctIntersection
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PerformClippingOfPolygons(ByVal subj_polygons As List(Of List(Of TypeLib.unEdPoint)), ByVal clip_polygons As List(Of List(Of TypeLib.unEdPoint)), ByVal clip_type As ClipperLib.ClipType) As List(Of List(Of TypeLib.unEdPoint))
        ' Here a Nothing list makes TransformListOfList throw. The error is logged and an empty
        ' list is returned.
        Try
            Dim subj As List(Of List(Of ClipperLib.IntPoint)) = TransformListOfList(subj_polygons)
            Dim clip As List(Of List(Of ClipperLib.IntPoint)) = TransformListOfList(clip_polygons)

            ' Perform clipping
            Dim objClipper As New ClipperLib.Clipper
            Dim solution As New List(Of List(Of ClipperLib.IntPoint))
            ' 1. parameter: subject polygon, path is closed, set enddtype is closed polygon
            objClipper.AddPolygons(subj, ClipperLib.PolyType.ptSubject)
            ' 2. parameter: clip polygon, path is closed, set enddtype is closed polygon
            objClipper.AddPolygons(clip, ClipperLib.PolyType.ptClip)
            ' Perform clipping
            objClipper.Execute(clip_type, solution, ClipperLib.PolyFillType.pftNonZero, ClipperLib.PolyFillType.pftNonZero)
            '       (subj_polygon) ctDifference or ClipType.ctIntersection        (clip_polygon)
            Return TransformListOfList(solution)
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdClipperLib:PerformClippingOfPolygons", ex, "", "unEd")
        End Try
        Return New List(Of List(Of TypeLib.unEdPoint))
    End Function
#End Region

#Region "Buffering"
    ''' <summary>
    ''' Perform buffering of polygon
    ''' </summary>
    ''' <param name="subj_polygon">
    ''' Subject polygon. 
    ''' When this parameter is null (Nothing) then returnes null (Nothing)
    ''' </param>
    ''' <param name="buffer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PerformBufferingOfPolygon(ByVal subj_polygon As List(Of TypeLib.unEdPoint), ByVal buffer As Double) As List(Of TypeLib.unEdPoint)
        ' The offset is given in map units times scale, so 0.5 becomes 500. The input is returned
        ' unchanged on error, or when the offset yields anything but exactly one path. That covers
        ' a shape shrunk away or split in two, and a Nothing input comes back as Nothing. A single
        ' result has Z = 0.
        Try
            Dim buff As List(Of List(Of ClipperLib.IntPoint)) = ClipperLib.Clipper.OffsetPolygons(New List(Of List(Of ClipperLib.IntPoint)) From {TransformList(subj_polygon)}, scale * buffer)
            If buff.Count = 1 Then
                Return TransformList(buff(0))
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdClipperLib:PerformBufferingOfPolygon", ex, "", "unEd")
        End Try
        Return subj_polygon
    End Function
#End Region

#Region "Method for transformation ovedw"
    ''' <summary>
    ''' Transform list of list of vertexes which is in List(Of List(Of TypeLib.unEdPoint)) or List(Of List(Of ClipperLib.IntPoint)) to List(Of List(Of ClipperLib.IntPoint))
    ''' </summary>
    ''' <param name="list_of_list">List(Of List(Of TypeLib.unEdPoint)) or List(Of List(Of ClipperLib.IntPoint))</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformListOfList(ByVal list_of_list As List(Of List(Of TypeLib.unEdPoint))) As List(Of List(Of ClipperLib.IntPoint))
        ' A Nothing outer list throws at Count, while an empty one gives an empty result.
        Dim reslt As New List(Of List(Of ClipperLib.IntPoint))
        If Not list_of_list.Count < 1 Then
            Dim count As Integer = list_of_list.Count - 1
            For i As Integer = 0 To count
                reslt.Add(TransformList(list_of_list(i)))
            Next i
        End If
        Return reslt
    End Function

    ''' <summary>
    ''' Transform list of list of vertexes which is in List(Of List(Of TypeLib.unEdPoint)) or List(Of List(Of ClipperLib.IntPoint)) to List(Of List(Of TypeLib.unEdPoint))
    ''' </summary>
    ''' <param name="list_of_list">List(Of List(Of TypeLib.unEdPoint)) or List(Of List(Of ClipperLib.IntPoint))</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformListOfList(ByVal list_of_list As List(Of List(Of ClipperLib.IntPoint))) As List(Of List(Of TypeLib.unEdPoint))
        Dim reslt As New List(Of List(Of TypeLib.unEdPoint))
        If Not list_of_list.Count < 1 Then
            Dim count As Integer = list_of_list.Count - 1
            For i As Integer = 0 To count
                reslt.Add(TransformList(list_of_list(i)))
            Next i
        End If
        Return reslt
    End Function

    ''' <summary>
    ''' Transform list of vertexes defined by List(Of TypeLib.unEdPoint) to List(Of ClipperLib.IntPoint)
    ''' </summary>
    ''' <param name="vertexes">List(Of TypeLib.unEdPoint)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformList(ByVal vertexes As List(Of TypeLib.unEdPoint)) As List(Of ClipperLib.IntPoint)
        Dim reslt As New List(Of ClipperLib.IntPoint)
        If Not (vertexes Is Nothing OrElse vertexes.Count < 1) Then
            Dim count As Integer = vertexes.Count - 1
            For i As Integer = 0 To count
                reslt.Add(TransformPoint(vertexes(i)))
            Next i
        End If
        Return reslt
    End Function

    ''' <summary>
    ''' Transform list of vertexes defined by List(Of ClipperLib.IntPoint) to List(Of TypeLib.unEdPoint)
    ''' </summary>
    ''' <param name="vertexes">List(Of ClipperLib.IntPoint)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformList(ByVal vertexes As List(Of ClipperLib.IntPoint)) As List(Of TypeLib.unEdPoint)
        Dim reslt As New List(Of TypeLib.unEdPoint)
        If Not (vertexes Is Nothing OrElse vertexes.Count < 1) Then
            Dim count As Integer = vertexes.Count - 1
            For i As Integer = 0 To count
                reslt.Add(TransformPoint(vertexes(i)))
            Next i
        End If
        Return reslt
    End Function

    ''' <summary>
    ''' Transformation of vertex TypeLib.unEdPoint to ClipperLib.IntPoint
    ''' </summary>
    ''' <param name="vertex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformPoint(ByVal vertex As TypeLib.unEdPoint) As ClipperLib.IntPoint
        ' CLng rounds to nearest, half to even, so 0.0005 * 1000 = 0.5 becomes 0. Coordinates
        ' beyond the Long range after scaling throw OverflowException.
        Return New ClipperLib.IntPoint(CLng(scale * vertex.X), CLng(scale * vertex.Y))
    End Function

    ''' <summary>
    ''' Transform vertex ClipperLib.IntPoint to TypeLib.unEdPoint 
    ''' </summary>
    ''' <param name="vertex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TransformPoint(ByVal vertex As ClipperLib.IntPoint) As TypeLib.unEdPoint
        ' / is floating division, so 1234568 / 1000 = 1234.568 with no truncation. Z is always 0
        ' on the way back.
        Return New TypeLib.unEdPoint(vertex.X / scale, vertex.Y / scale, 0)
    End Function
#End Region

End Module
