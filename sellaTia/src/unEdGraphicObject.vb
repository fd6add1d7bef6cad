Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

''' <summary>
''' Styles of the graphic objects, the canvas coordinate system and the drawing of one feature. The
''' canvas zoom rectangle is in hundredths of map units, its Top is the largest Y, and ScaleRate is
''' pixels per hundredth of a unit.
''' </summary>
Module unEdGraphicObject

#Region "styles"
    ''' <summary>
    ''' Each call builds a new style object of the class that matches the feature type. A feature
    ''' type not matched here gives Nothing, so callers must check the result.
    ''' </summary>
    Public Function CreateNewGraphicObjectStyle(ByVal FeatureType As enumFeatureType) As IGraphicObjectStyle
        Select Case FeatureType
            Case enumFeatureType.Point
                Return New Style.clsGraphicObjectPointStyle
            Case enumFeatureType.Edge
                Return New Style.clsGraphicObjectEdgeStyle
            Case enumFeatureType.Region
                Return New Style.clsGraphicObjectRegionStyle
            Case enumFeatureType.enumText
                Return New Style.clsGraphicObjectTextStyle
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Point types are 1 to 3 (the text is 3), line types 4 to 6 and region types 7 to 9.
    ''' </summary>
    Public Function CreateNewGraphicObjectStyle(ByVal GraphicObjectType As enumGraphicObjectType) As IGraphicObjectStyle
        ' Text is tested first, before the two ranges. Each "To" range matches the underlying enum
        ' values between its two members, so these branches depend on the numeric order of
        ' enumGraphicObjectType; inserting a member inside a range moves it into that style
        ' family.
        Select Case GraphicObjectType
            Case enumGraphicObjectType.enumText
                Return CreateNewGraphicObjectStyle(enumFeatureType.enumText)
            Case enumGraphicObjectType.POINT, enumGraphicObjectType.enumMarker
                Return CreateNewGraphicObjectStyle(enumFeatureType.Point)
            Case enumGraphicObjectType.UsekObjekt To enumGraphicObjectType.GRIP
                Return CreateNewGraphicObjectStyle(enumFeatureType.Edge)
            Case enumGraphicObjectType.enumPolygon To enumGraphicObjectType.ELLIPSE
                Return CreateNewGraphicObjectStyle(enumFeatureType.Region)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps each feature type back to the first graphic object type of its family. The legend code
    ''' uses it to choose a drawing type for a bare style; an unmatched type gives None.
    ''' </summary>
    Public Function GetDefaultGraphicObjectType(ByVal FeatureType As enumFeatureType) As enumGraphicObjectType
        Select Case FeatureType
            Case enumFeatureType.Point
                Return enumGraphicObjectType.POINT
            Case enumFeatureType.Edge
                Return enumGraphicObjectType.UsekObjekt
            Case enumFeatureType.Region
                Return enumGraphicObjectType.enumPolygon
            Case enumFeatureType.enumText
                Return enumGraphicObjectType.enumText
        End Select
        Return enumGraphicObjectType.None
    End Function

    ''' <summary>
    ''' The vertex list is assigned to the graphic object, and the object is then assigned back to
    ''' the feature. A feature with no graphic object makes go.Vertexes throw, and that error is
    ''' logged rather than raised. With refresh_extend left False the stored extents are not
    ''' recomputed, so callers that move vertexes beyond the old bounds must ask for the refresh.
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
            GlobalWriteError("unEdGraphicObject:SetValueOfGraphicObjectVertexes", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "zoom and coordinates"
    ''' <summary>
    ''' Offsets are added to Left, Bottom, Right and Top in argument order (D0X, D0Y, D1X, D1Y).
    ''' Negative D0 with positive D1 widens the window (zoom out); equal pairs shift it (pan).
    ''' </summary>
    Public Sub ChangeZoomByValue(ByVal D0X As Integer, ByVal D0Y As Integer, ByVal D1X As Integer, ByVal D1Y As Integer, ByRef ZoomRect As Rectangle)
        ' The Top argument takes D1Y and the Bottom argument takes D0Y because Top holds the
        ' largest Y. LTRB (0, 1000, 2000, 0) with offsets (-100, -100, 100, 100) gives (-100,
        ' 1100, 2100, -100). Height is negative here, but Top and Bottom still return the values
        ' passed in.
        ZoomRect = Rectangle.FromLTRB(ZoomRect.Left + D0X, ZoomRect.Top + D1Y, ZoomRect.Right + D1X, ZoomRect.Bottom + D0Y)
    End Sub

    ''' <summary>
    ''' The window over every shown table, raster and grid of the list. With nothing to show the
    ''' rectangle is left as it was.
    ''' </summary>
    Public Sub ZoomAll(ByVal ListOfTables As List(Of structCanvasTable), ByRef ZoomRect As Rectangle)
        ' Errors are logged and ZoomRect keeps its old value. One case is CInt overflowing for
        ' extents beyond about 21 million units.
        Try
            Dim ext As New clsExtends
            For Each t As structCanvasTable In ListOfTables
                If t.Show Then
                    ' Names are looked up in vector tables, then rasters, then grids. A name found
                    ' in an earlier collection is never read from a later one.
                    If objTables.ContainsKey(t.Name) Then
                        ext.Enlarge(objTables(t.Name).Extends)
                    ElseIf objRasters.ContainsKey(t.Name) Then
                        ' A raster adds only its two corners. A grid below adds every vertex of
                        ' every cell.
                        ext.Enlarge(objRasters(t.Name).UpperLeftCorner)
                        ext.Enlarge(objRasters(t.Name).LowerRightCorner)
                    ElseIf objGrids.ContainsKey(t.Name) Then
                        For Each g As structGridObjects In objGrids(t.Name).grid
                            ext.Enlarge(g.graphic_object.Vertexes)
                        Next
                    End If
                End If
            Next
            If ext.Xmin <= ext.Xmax AndAlso ext.Ymin <= ext.Ymax Then
                ' Units are multiplied by 100 and Ymax becomes Top. X from 10 to 20 and Y from 5
                ' to 8 give LTRB (1000, 800, 2000, 500).
                ZoomRect = Rectangle.FromLTRB(CInt(100 * ext.Xmin), CInt(100 * ext.Ymax), CInt(100 * ext.Xmax), CInt(100 * ext.Ymin))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdGraphicObject:ZoomAll", ex, "", "unEd")
        End Try
    End Sub

    Public Sub RecalculateUnitsToPixels(ByVal x As Double, ByVal y As Double, ByRef px As Integer, ByRef py As Integer, _
                                        ByVal ZoomRect As Rectangle, ByVal MarginXY As Point, ByVal ScaleRate As Double)
        ' The Y term is reversed because map Y grows upward while pixel Y grows downward. Take
        ' Left 1000, Top 800, margin (10, 10), ScaleRate 0.5 and point (15, 7): px = 10 + 0.5 ×
        ' 500 = 260 and py = 10 + 0.5 × 100 = 60. CInt rounds to the nearest integer.
        px = CInt(MarginXY.X + ScaleRate * (100 * x - ZoomRect.Left))
        py = CInt(MarginXY.Y + ScaleRate * (ZoomRect.Top - 100 * y))
    End Sub

    ''' <summary>
    ''' The exact inverse of RecalculateUnitsToPixels.
    ''' </summary>
    Public Sub RecalculatePixelsToUnits(ByVal px As Integer, ByVal py As Integer, ByRef x As Double, ByRef y As Double, _
                                        ByVal ZoomRect As Rectangle, ByVal MarginXY As Point, ByVal ScaleRate As Double)
        ' With the numbers above, pixel (260, 60) gives (15, 7) again. Forward rounding to whole
        ' pixels is not undone, so a round trip can differ by up to half a pixel. The division is
        ' done in Double, so a ScaleRate of zero yields infinities, not an exception.
        x = (ZoomRect.Left + (px - MarginXY.X) / ScaleRate) / 100
        y = (ZoomRect.Top - (py - MarginXY.Y) / ScaleRate) / 100
    End Sub
#End Region

#Region "drawing"
    ''' <summary>
    ''' Draws the feature and each part of its graphic object. A style passed in replaces the
    ''' feature's own style and colours its library mark or line (as a thematic style does).
    ''' </summary>
    Public Sub RedrawFeature(ByVal hDc As Graphics, ByVal f As IFeature, ByVal ZoomRect As Rectangle, ByVal MarginXY As Point, _
                             ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                             ByVal DrawVertexes As Boolean, ByVal DrawDirectionArrow As Boolean, _
                             ByVal style As IGraphicObjectStyle, ByVal bPrintPlot As Boolean)
        Try
            ' This is recorded before the fallback below replaces the Nothing, so the drawers can
            ' still tell a passed-in style from the feature's own.
            Dim is_thema As Boolean = style IsNot Nothing
            If style Is Nothing Then style = f.Style
            If style Is Nothing OrElse f.GraphicObject Is Nothing Then Exit Sub
            Dim go As IGraphicObject = f.GraphicObject
            ' The main vertex list comes first, then each part's list. Each list is converted and
            ' drawn as a separate shape, so the parts never join one another.
            Dim parts As New List(Of List(Of unEdPoint))
            parts.Add(go.Vertexes)
            For i As Integer = 0 To go.NumberOfParts - 1
                parts.Add(go.Part(i).Vertexes)
            Next
            For Each vertexes As List(Of unEdPoint) In parts
                ' Parts that are Nothing or empty are skipped; every later step assumes at least
                ' one point.
                If vertexes Is Nothing OrElse vertexes.Count = 0 Then Continue For
                Dim arrPoints(vertexes.Count - 1) As Point
                For i As Integer = 0 To vertexes.Count - 1
                    ' Array elements of a structure are variables, so X and Y are written straight
                    ' into arrPoints(i) through the ByRef parameters.
                    RecalculateUnitsToPixels(vertexes(i).X, vertexes(i).Y, arrPoints(i).X, arrPoints(i).Y, ZoomRect, MarginXY, ScaleRate)
                Next
                ' The first interface the style implements decides the drawer. A text style uses
                ' only the first point of each part.
                If TypeOf style Is IGraphicObjectTextStyle Then
                    RedrawFeature_Text(hDc, style, arrPoints(0), ScaleRate)
                ElseIf TypeOf style Is IGraphicObjectPointStyle Then
                    RedrawFeature_Point(hDc, style, go.Type, arrPoints, ScaleRate, CurrentScale, NoPixelsInMM, is_thema)
                ElseIf TypeOf style Is IGraphicObjectRegionStyle Then
                    RedrawFeature_Polygon(hDc, style, go.Type, arrPoints, ScaleRate, CurrentScale, NoPixelsInMM, is_thema)
                ElseIf TypeOf style Is IGraphicObjectEdgeStyle Then
                    RedrawFeature_Polyline(hDc, style, go.Type, arrPoints, ScaleRate, CurrentScale, NoPixelsInMM, DrawDirectionArrow, is_thema, bPrintPlot)
                End If
                ' Vertex markers are 4 × 4 pixel squares centred on each point, drawn after the
                ' shape so they stay visible.
                If DrawVertexes Then
                    For Each p As Point In arrPoints
                        hDc.DrawRectangle(Pens.Black, p.X - 2, p.Y - 2, 4, 4)
                    Next
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdGraphicObject:RedrawFeature", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' A mark of the style library when the style names one, otherwise a circle of the style's
    ''' diameter (in map units) with its pen and brush.
    ''' </summary>
    Public Sub RedrawFeature_Point(ByVal hDc As Graphics, ByVal style As IGraphicObjectPointStyle, ByVal GraphicObjectType As enumGraphicObjectType, _
                                   ByVal arrPoints() As Point, ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                                   ByVal is_thema As Boolean)
        ' Diameter × 100 gives hundredths and halving gives the radius, hence the factor 50.
        ' Diameter 2 at ScaleRate 0.5 gives r = 50 pixels.
        Dim r As Single = CSng(style.Diameter * 50 * ScaleRate)
        For Each p As Point In arrPoints
            ' A mark from the style library wins over the circle. The style is handed on only for
            ' thematic drawing, where it colours the mark.
            If style.unEdPointStyle IsNot Nothing AndAlso objStyle.StyleMarks.ContainsKey(style.unEdPointStyle) Then
                objStyle.DrawUnEdStyleMarkOnDC(hDc, style.unEdPointStyle, p.X, p.Y, 0, ScaleRate, CSng(CurrentScale), NoPixelsInMM, 0.0, 0, If(is_thema, style, Nothing), is_thema)
            Else
                Dim rect As RectangleF = RectangleF.FromLTRB(p.X - r, p.Y - r, p.X + r, p.Y + r)
                ' The fill comes before the outline so the outline stays on top. A NoBrush type
                ' skips the fill.
                If style.Brush IsNot Nothing AndAlso style.Brush.Type <> enumBrushType.NoBrush Then hDc.FillEllipse(style.Brush.GetBrush, rect)
                If style.Pen IsNot Nothing Then hDc.DrawEllipse(style.Pen.GetPen, rect)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A line or multiline of the style library when the style names one, otherwise the style's
    ''' pen; for printing its width follows the device resolution. The direction arrow sits at the
    ''' middle of the line, DirectionArrowHeight millimetres high.
    ''' </summary>
    Public Sub RedrawFeature_Polyline(ByVal hDc As Graphics, ByVal style As IGraphicObjectEdgeStyle, ByVal GraphicObjectType As enumGraphicObjectType, _
                                      ByVal arrPoints() As Point, ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                                      ByVal DrawDirectionArrow As Boolean, ByVal is_thema As Boolean, ByVal bPrintPlot As Boolean)
        ' With fewer than two points nothing is drawn, not even the direction arrow.
        If arrPoints.Length < 2 Then Exit Sub
        Dim name As String = style.unEdEdgeStyle
        ' Replacing Nothing with an empty string means the lookups below always receive a string.
        If name Is Nothing Then name = ""
        ' Single lines are looked up before multilines, and the style's plain pen is used only
        ' when neither library knows the name.
        If objStyle.StyleLines.ContainsKey(name) Then
            objStyle.DrawUnEdStyleLineOnDC(hDc, name, arrPoints, ScaleRate, CSng(CurrentScale), NoPixelsInMM, style, GraphicObjectType, 0, If(is_thema, style, Nothing))
        ElseIf objStyle.StyleMultilines.ContainsKey(name) Then
            objStyle.DrawUnEdStyleMultiLineOnDC(hDc, name, arrPoints, ScaleRate, CSng(CurrentScale), NoPixelsInMM, style, GraphicObjectType, 0, If(is_thema, style, Nothing))
        ElseIf style.Pen IsNot Nothing Then
            Dim pen As Pen = style.Pen.GetPen
            If bPrintPlot Then
                ' The width is changed on a clone, so the pen returned by GetPen keeps its width.
                ' On a device at twice DEFAULT_DPI a width 2 pen becomes 4.
                pen = CType(pen.Clone, Pen)
                pen.Width = CSng(pen.Width * hDc.DpiX / DEFAULT_DPI)
            End If
            ' GRIP objects are drawn as a smooth curve through the points; every other type is
            ' drawn as straight segments.
            If GraphicObjectType = enumGraphicObjectType.GRIP Then
                hDc.DrawCurve(pen, arrPoints)
            Else
                hDc.DrawLines(pen, arrPoints)
            End If
        End If

        If DrawDirectionArrow AndAlso style.Pen IsNot Nothing Then
            ' Integer division picks the middle segment: 5 points give segment 2 to 3, and 2
            ' points give segment 0 to 1.
            Dim i As Integer = (arrPoints.Length - 1) \ 2
            Dim dx As Double = arrPoints(i + 1).X - arrPoints(i).X
            Dim dy As Double = arrPoints(i + 1).Y - arrPoints(i).Y
            Dim d As Double = Math.Sqrt(dx * dx + dy * dy)
            ' A zero-length middle segment has no direction, so no arrow is drawn.
            If d > 0 Then
                Dim h As Double = DirectionArrowHeight * NoPixelsInMM
                dx = dx / d : dy = dy / d
                Dim cx As Double = (arrPoints(i).X + arrPoints(i + 1).X) / 2
                Dim cy As Double = (arrPoints(i).Y + arrPoints(i + 1).Y) / 2
                ' The tip lies h/2 ahead of the segment midpoint along the unit direction. The two
                ' base corners lie h/2 behind it, each h/3 to one side, so the base is 2h/3 wide.
                ' With h = 12 pixels the tip is 6 ahead and the base is 8 wide.
                Dim arrow() As PointF = {New PointF(CSng(cx + dx * h / 2), CSng(cy + dy * h / 2)), _
                                         New PointF(CSng(cx - dx * h / 2 - dy * h / 3), CSng(cy - dy * h / 2 + dx * h / 3)), _
                                         New PointF(CSng(cx - dx * h / 2 + dy * h / 3), CSng(cy - dy * h / 2 - dx * h / 3))}
                ' The arrow takes the pen colour and is drawn whenever a pen exists, even when a
                ' library line drew the segment.
                Using b As New SolidBrush(style.Pen.Color.GetColor)
                    hDc.FillPolygon(b, arrow)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' A rectangle or an ellipse is given by two opposite corners, a polygon by its vertexes.
    ''' </summary>
    Public Sub RedrawFeature_Polygon(ByVal hDc As Graphics, ByVal style As IGraphicObjectRegionStyle, ByVal GraphicObjectType As enumGraphicObjectType, _
                                     ByVal arrPoints() As Point, ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                                     ByVal is_thema As Boolean)
        Using path As New GraphicsPath
            ' Only the first two points are used, and Min and Max let any pair of opposite corners
            ' give the same rectangle. A BOX or ELLIPSE with one point falls through to the checks
            ' below and draws nothing.
            If (GraphicObjectType = enumGraphicObjectType.BOX OrElse GraphicObjectType = enumGraphicObjectType.ELLIPSE) AndAlso arrPoints.Length >= 2 Then
                Dim rect As Rectangle = Rectangle.FromLTRB(Math.Min(arrPoints(0).X, arrPoints(1).X), Math.Min(arrPoints(0).Y, arrPoints(1).Y), _
                                                           Math.Max(arrPoints(0).X, arrPoints(1).X), Math.Max(arrPoints(0).Y, arrPoints(1).Y))
                If GraphicObjectType = enumGraphicObjectType.BOX Then path.AddRectangle(rect) Else path.AddEllipse(rect)
            ElseIf arrPoints.Length >= 3 Then
                path.AddPolygon(arrPoints)
            Else
                ' A polygon needs at least three points; anything less draws nothing.
                Exit Sub
            End If
            ' Fill then outline, as for points. The Using block disposes the path after both
            ' calls.
            If style.Brush IsNot Nothing AndAlso style.Brush.Type <> enumBrushType.NoBrush Then hDc.FillPath(style.Brush.GetBrush, path)
            If style.Pen IsNot Nothing Then hDc.DrawPath(style.Pen.GetPen, path)
        End Using
    End Sub

    ''' <summary>
    ''' The text is placed at the point moved by the style's offset (map units), turned by the font's
    ''' orientation (degrees, anticlockwise); its size is in map units, so a text too small to read
    ''' is not drawn.
    ''' </summary>
    Private Sub RedrawFeature_Text(ByVal hDc As Graphics, ByVal style As IGraphicObjectTextStyle, ByVal p As Point, ByVal ScaleRate As Double)
        If style.Font Is Nothing OrElse String.IsNullOrEmpty(style.Text) Then Exit Sub
        Dim fnt As Font = style.Font.GetFont(ScaleRate)
        ' Nothing back from GetFont is taken to mean the text is too small at this scale.
        If fnt Is Nothing Then Exit Sub
        ' The graphics state is saved so the translation and rotation do not affect later drawing
        ' on the same Graphics. Finally restores it and disposes the font even if DrawString
        ' fails.
        Dim state As GraphicsState = hDc.Save()
        Try
            ' The offset is converted to pixels the same way as vertexes, and Y is subtracted
            ' because pixel Y grows downward. Offset (1, 2) at ScaleRate 0.5 moves the text 50
            ' pixels right and 100 up.
            hDc.TranslateTransform(CSng(p.X + 100 * ScaleRate * style.Offset.X), CSng(p.Y - 100 * ScaleRate * style.Offset.Y))
            hDc.RotateTransform(-style.Font.Orientation)
            Using sf As New StringFormat, b As New SolidBrush(style.Font.Color.GetColor)
                sf.Alignment = style.Font.Alignment
                sf.LineAlignment = style.Font.LineAlignment
                ' Drawing at the translated origin makes the alignment settings position the text
                ' around the placement point itself.
                hDc.DrawString(style.Text, fnt, b, 0, 0, sf)
            End Using
        Finally
            hDc.Restore(state)
            fnt.Dispose()
        End Try
    End Sub
#End Region

End Module
