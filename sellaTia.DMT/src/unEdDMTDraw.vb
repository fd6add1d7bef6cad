' Draws the loaded TIN behind the canvas content. Edges and vertex markers are drawn in light
' gray. Model coordinates are multiplied by 100 to compare with canvasZoomRect, whose Top is
' treated as the upper Y bound and Bottom as the lower. RedrawBackground first calls
' DMTIntersectsCanvasZoomRectangle. RedrawDMT then turns every point into a pixel through
' RecalculateVertexesToPoints and RecalculateUnitsToPixels. It draws the triangles by index into
' that pixel array.
Imports sellaTia.TypeLib

Partial Public Class unEdDMT
    Implements sellaTia.TypeLib.IPlugin

    ''' <summary>
    ''' Compares the model's bounding box with the zoom rectangle. It returns False only if the
    ''' whole box lies beyond one side. For example, with Left = 50000 the limit is 500, and a
    ''' largest X of 499 gives False.
    ''' </summary>
    Private Function DMTIntersectsCanvasZoomRectangle(ByVal canvasZoomRect As Rectangle) As Boolean
        If Not sellaTiaDMTTin.ListOfPoints Is Nothing AndAlso sellaTiaDMTTin.ListOfPoints.Count > 0 Then
            If sellaTiaDMTTin.ListOfPoints.Max(Function(p) p.X) < canvasZoomRect.Left / 100 Then Return False
            If sellaTiaDMTTin.ListOfPoints.Max(Function(p) p.Y) < canvasZoomRect.Bottom / 100 Then Return False

            If sellaTiaDMTTin.ListOfPoints.Min(Function(p) p.X) > canvasZoomRect.Right / 100 Then Return False
            If sellaTiaDMTTin.ListOfPoints.Min(Function(p) p.Y) > canvasZoomRect.Top / 100 Then Return False

            Return True
        Else
            ' A null or empty point list counts as no overlap, so nothing is drawn.
            Return False
        End If
    End Function

    ''' <summary>
    ''' All four edges are inclusive. With Left = 1000 and Right = 2000, X = 10 and X = 20 both
    ''' pass.
    ''' </summary>
    Private Function PointInCanvasZoomRectangle(ByVal p As unEdPoint, ByVal canvasZoomRect As Rectangle) As Boolean
        If (canvasZoomRect.Left / 100 <= p.X AndAlso p.X <= canvasZoomRect.Right / 100) AndAlso (canvasZoomRect.Bottom / 100 <= p.Y AndAlso p.Y <= canvasZoomRect.Top / 100) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub RedrawDMT(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As Rectangle, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double)
        Dim apiPoint() As System.Drawing.Point = Nothing
        ' apiPoint gets one pixel per point, in the same order as ListOfPoints. This is why vv0,
        ' vv1 and vv2 can index it directly.
        Dim pointsCount As Integer = RecalculateVertexesToPoints(sellaTiaDMTTin.ListOfPoints, apiPoint, canvasZoomRect, canvasMarginXY, canvasScaleRate)

        ' Drawing needs a pixel for every point, because triangle indices address apiPoint
        ' directly.
        If pointsCount > 0 AndAlso pointsCount = sellaTiaDMTTin.ListOfPoints.Count Then

            'draw triangles
            For i As Integer = 0 To sellaTiaDMTTin.ListOfTriangles.Count - 1
                ' Triangles are not clipped here; every one is drawn. A vertex index outside the
                ' point list throws, and RedrawBackground logs the error.
                With sellaTiaDMTTin.ListOfTriangles.Item(i)
                    hDc.DrawLine(Pens.LightGray, apiPoint(.vv0), apiPoint(.vv1))
                    hDc.DrawLine(Pens.LightGray, apiPoint(.vv1), apiPoint(.vv2))
                    hDc.DrawLine(Pens.LightGray, apiPoint(.vv2), apiPoint(.vv0))
                End With
            Next

            'draw vertexes
            Dim recVert As Rectangle = Rectangle.FromLTRB(-3, -3, 3, 3)
            For i As Integer = 0 To sellaTiaDMTTin.ListOfPoints.Count - 1
                ' Only vertices inside the zoom rectangle get a circle-and-cross marker.
                If PointInCanvasZoomRectangle(sellaTiaDMTTin.ListOfPoints(i), canvasZoomRect) Then
                    recVert.X = apiPoint(i).X - 3
                    recVert.Y = apiPoint(i).Y - 3
                    hDc.DrawEllipse(Pens.LightGray, recVert)
                    ' The two diagonals form an X inside the circle.
                    hDc.DrawLine(Pens.LightGray, apiPoint(i).X - 2, apiPoint(i).Y - 2, apiPoint(i).X + 2, apiPoint(i).Y + 2)
                    hDc.DrawLine(Pens.LightGray, apiPoint(i).X - 2, apiPoint(i).Y + 2, apiPoint(i).X + 2, apiPoint(i).Y - 2)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the number of pixels produced, which equals Vertexes.Count.
    ''' </summary>
    Private Function RecalculateVertexesToPoints(ByVal Vertexes As List(Of unEdPoint), ByRef apiPoint() As System.Drawing.Point, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double) As Integer
        Dim ivDim As Integer = Vertexes.Count
        If ivDim > 0 Then
            ivDim -= 1
            ReDim apiPoint(ivDim)

            For i As Integer = 0 To ivDim
                RecalculateUnitsToPixels(Vertexes(i).X, Vertexes(i).Y, apiPoint(i).X, apiPoint(i).Y, canvasZoomRect, canvasMarginXY, canvasScaleRate)
            Next
        Else
            ' An empty list gives a zero-length array, so the caller gets 0 and draws nothing.
            ReDim apiPoint(-1)
        End If

        Return apiPoint.Length
    End Function

    Private Sub RecalculateUnitsToPixels(ByVal dblX As Double, ByVal dblY As Double, ByRef px As Integer, ByRef py As Integer, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double)
        ' Example: X = 12.34 gives 1234. With Left = 1000, scale 0.5 and margin 10, the pixel is
        ' 10 + 0.5 × 234 = 127.
        Dim dblPX As Double = (canvasMarginXY.X + canvasScaleRate * (dblX * 100 - canvasZoomRect.Left))
        ' CInt rounds to the nearest integer and throws OverflowException when the value falls
        ' outside the Integer range.
        px = CInt(dblPX)

        ' Y is flipped so that larger model Y appears higher on screen. With Top = 2000, Y = 15
        ' and scale 0.5, the pixel is marginY + 250.
        Dim dblPY As Double = (canvasMarginXY.Y + canvasScaleRate * (canvasZoomRect.Top - dblY * 100))
        py = CInt(dblPY)

    End Sub

End Class
