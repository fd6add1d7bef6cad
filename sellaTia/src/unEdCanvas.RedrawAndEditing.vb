' Renders the plan canvas and manages its editing state. Redraw paints layers in a fixed order
' onto a supplied Graphics or onto the canvas's memory bitmap: plugin background, rasters, vector
' tables and grids. Outside printing it then adds the highlight of the just-edited feature, the
' help polygon and objects in edit, the first and second selections and the thematic legend. The
' editing members share _mEditedTable, _mListOfEditedObjects, the first and second selection and
' the _mJustEdited fields: SetEdited fills the edit list, the Edit* methods change or save its
' geometry, and RefreshWorkingMode swaps the cursor and clears that state when the tool changes.
' GetClosestDistance serves snapping by searching the shown tables, point and text tables first.
Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

Partial Friend Class unEdCanvas

    ''' <summary>
    ''' Cursor built from an icon resource for the current working mode, kept so RefreshWorkingMode
    ''' can dispose it once the PictureBox no longer shows it. It stays Nothing while a stock cursor
    ''' is in use.
    ''' </summary>
    Private _mModeCursor As Cursor = Nothing

    ''' <summary>
    ''' Paints the whole plan for a viewport of px_width by px_height pixels. With no hDc it draws
    ''' on a new Graphics over _mMemBmp, cleared to white, and disposes it at the end; a caller's
    ''' Graphics is left open. bPrintPlot skips every editing overlay and the legend, and the legend
    ''' is drawn only on the memory bitmap. Errors are logged, and the status text is cleared in
    ''' every case.
    ''' </summary>
    Friend Sub Redraw(ByVal px_width As Integer, ByVal px_height As Integer, Optional ByVal DemandedScale As Integer = 0, Optional ByVal hDc As Graphics = Nothing, Optional ByVal bPrintPlot As Boolean = False)
        Dim objServis As New unEdServis

        objServis.SetCursor(Cursors.WaitCursor)
        objServis.StatusValue(unEdLanguage.UpdateLanguageOfItem("status.redrawing"))

        Try
            Dim bDispose As Boolean = False
            ' When this method owns the Graphics, the settings below favour speed in compositing
            ' and image scaling but keep antialiased vector lines; bDispose records that
            ' ownership.
            If IsNothing(hDc) Then
                hDc = Graphics.FromImage(_mMemBmp)
                hDc.CompositingMode = CompositingMode.SourceOver
                hDc.CompositingQuality = CompositingQuality.HighSpeed
                hDc.InterpolationMode = InterpolationMode.Low
                hDc.PixelOffsetMode = PixelOffsetMode.None
                hDc.SmoothingMode = SmoothingMode.HighQuality
                hDc.Clear(Color.White)
                bDispose = True
            End If

            ' Pixels per millimetre of the target device, fetched once here and then handed to
            ' every table and feature renderer below.
            _mNoPixelsInMM = Get_NoPXInMM_X(hDc)

            Dim path As New GraphicsPath
            ' Runs before any layer is drawn, so every renderer below gets the zoom, margin and
            ' scale state as it stands after this call.
            Call ScaleRateRecalcul(px_width, px_height, hDc, DemandedScale)
            ' Clip to the viewport offset by the margin, so no layer paints into the margin; e.g.
            ' margin (10,20) with an 800x600 viewport gives the rectangle from 10,20 to 810,620.
            Dim rectClip As Rectangle = Rectangle.FromLTRB(_mvarMarginXY.X, _mvarMarginXY.Y, _mvarMarginXY.X + px_width, _mvarMarginXY.Y + px_height)
            path.AddRectangle(rectClip)
            hDc.SetClip(path)

            ' Background plugins are tried in list order, and the first whose RedrawBackground
            ' returns True ends the loop, so no plugin after it draws. Skipped when the plan lists
            ' no tables.
            If ListOfPlugins.Count > 0 AndAlso _mListOfTableNames.Count > 0 Then
                For t As Integer = 0 To ListOfPlugins.Count - 1
                    If ListOfPlugins(t).RedrawBackground(hDc, rectClip, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate) Then
                        Exit For
                    End If
                Next
            End If

            ' Rasters are drawn before vectors, in the plan's table order; only shown tables that
            ' have a loaded raster are drawn.
            If objRasters.Count > 0 AndAlso _mListOfTableNames.Count > 0 Then
                For Each tableName As structCanvasTable In _mListOfTableNames
                    If tableName.Show Then
                        If objRasters.ContainsKey(tableName.Name) Then
                            Dim clr As Color = Color.Black
                            ' For rasters the ThematicMapName field carries a colour: numeric text
                            ' is read as a packed ARGB integer, other text as a known colour name,
                            ' and an empty field keeps black.
                            If tableName.ThematicMapName.Length > 0 Then
                                If IsNumeric(tableName.ThematicMapName) Then
                                    clr = Color.FromArgb(CInt(tableName.ThematicMapName))
                                Else
                                    clr = Color.FromName(tableName.ThematicMapName)
                                End If
                            End If
                            objRasters(tableName.Name).Redraw(hDc, rectClip, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, clr, False)
                        End If
                    End If
                Next
            End If

            ' Vector tables are drawn in the plan's order, so later tables paint over earlier
            ' ones.
            If objTables.Count > 0 AndAlso _mListOfTableNames.Count > 0 Then
                For Each tableName As structCanvasTable In _mListOfTableNames
                    If tableName.Show Then
                        Dim ThemeMapIndex As Integer = -1
                        ' A thematic map must match by both its name and its source table; the
                        ' first such map in objThematicMaps wins, and -1 means none matched.
                        If tableName.ThematicMapName.Length > 0 Then
                            If objThematicMaps.Count > 0 Then
                                For t As Integer = 0 To objThematicMaps.Count - 1
                                    If String.Equals(tableName.ThematicMapName, objThematicMaps(t).name) AndAlso String.Equals(tableName.Name, objThematicMaps(t).src_table) Then
                                        ThemeMapIndex = t
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If objTables.ContainsKey(tableName.Name) Then
                            ' A matched thematic map is used unless the table is set to draw with
                            ' its default style; in that case, and when no map matches, the
                            ' table's normal Redraw runs.
                            If ThemeMapIndex > -1 AndAlso Not tableName.DrawAsDefault Then
                                objTables(tableName.Name).RedrawThematicMap(hDc, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, ThemeMapIndex, tableName.DrawVertexes,
                                                           tableName.DrawAsDefault, tableName.DrawDirectionArrow, bPrintPlot)

                            Else
                                objTables(tableName.Name).Redraw(hDc, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, tableName.DrawVertexes,
                                                                tableName.DrawAsDefault, tableName.DrawDirectionArrow, bPrintPlot)

                            End If
                        End If
                    End If
                Next
            End If

            ' One box feature and one text feature are reused for every grid cell, only their
            ' geometry, style and text being swapped.
            If objGrids.Count > 0 AndAlso _mListOfTableNames.Count > 0 Then
                Dim objFeatRect As IFeature = New clsFeature(New clsGraphicObject(enumGraphicObjectType.BOX)) 'pro kazdy prvek grid samostatne nastaveni
                Dim objFeatText As IFeature = New clsFeature(New clsGraphicObject(enumGraphicObjectType.enumText))
                Dim txtPt As New unEdPoint
                Dim arrVts As New List(Of unEdPoint)
                arrVts.Add(txtPt)
                For Each tableName As structCanvasTable In _mListOfTableNames
                    If tableName.Show Then
                        If objGrids.ContainsKey(tableName.Name) Then
                            Dim cnt As Integer = objGrids(tableName.Name).grid.Count
                            If cnt > 0 Then
                                cnt -= 1 'od 0 do COUNT
                                ' Fresh styles are created per table and filled from that grid's
                                ' rect_style and text_style, so one grid's styling does not carry
                                ' over into the next.
                                objFeatRect.Style = CreateNewGraphicObjectStyle(enumGraphicObjectType.BOX)
                                objFeatRect.Style.Copy(objGrids(tableName.Name).rect_style)
                                objFeatText.Style = CreateNewGraphicObjectStyle(enumGraphicObjectType.enumText)
                                objFeatText.Style.Copy(objGrids(tableName.Name).text_style)

                                For tt As Integer = 0 To cnt
                                    objFeatRect.GraphicObject = objGrids(tableName.Name).grid(tt).graphic_object
                                    RedrawFeature(hDc, objFeatRect, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, False, False, Nothing, False)
                                    DirectCast(objFeatText.Style, IGraphicObjectTextStyle).Text = objGrids(tableName.Name).grid(tt).name
                                    ' The label sits at the midpoint of the cell's first two
                                    ' vertexes; e.g. vertexes (0,0) and (10,20) put it at (5,10).
                                    txtPt.X = (objGrids(tableName.Name).grid(tt).graphic_object.Vertexes(0).X + objGrids(tableName.Name).grid(tt).graphic_object.Vertexes(1).X) / 2
                                    txtPt.Y = (objGrids(tableName.Name).grid(tt).graphic_object.Vertexes(0).Y + objGrids(tableName.Name).grid(tt).graphic_object.Vertexes(1).Y) / 2
                                    arrVts(0).Copy(txtPt)
                                    ' The one-point list moves the text feature to the label
                                    ' position before it is drawn.
                                    SetValueOfGraphicObjectVertexes(arrVts, objFeatText, False)
                                    RedrawFeature(hDc, objFeatText, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, False, False, Nothing, False)
                                Next
                            End If
                        End If
                    End If
                Next
            End If

            ' Clip removed so the editing overlays below can reach the whole surface.
            hDc.ResetClip()

            ' Everything from here is on-screen editing feedback, left off printouts.
            If Not bPrintPlot Then
                ' The just-edited feature is drawn again on top in a highlight style; an empty
                ' table name or index -1 skips it.
                If _mJustEditedTable.Length > 0 AndAlso _mJustEditedIndex > -1 Then
                    If objTables.ContainsKey(_mJustEditedTable) AndAlso Not objTables(_mJustEditedTable).Features(_mJustEditedIndex) Is Nothing Then
                        ' A new style for the feature's type is built rather than changing the
                        ' feature's own style, so the highlight leaves stored styling untouched.
                        Dim objStyle As IGraphicObjectStyle = CreateNewGraphicObjectStyle(objTables(_mJustEditedTable).Features(_mJustEditedIndex).GraphicObject.Type)

                        If TypeOf objStyle Is IGraphicObjectEdgeStyle Then
                            DirectCast(objStyle, IGraphicObjectEdgeStyle).Pen = JustEditedObjectPen
                        End If

                        If TypeOf objStyle Is IGraphicObjectRegionStyle Then
                            DirectCast(objStyle, IGraphicObjectRegionStyle).Brush = JustEditedObjectBrush
                        End If

                        ' For system feature tables the point and edge symbols come from the
                        ' table's default style, not from the feature.
                        If IsSystemFeatureTable(objTables(_mJustEditedTable).Name) Then
                            'u objektu vybraneho v OD se prepisou hodnota dle nastaveni v OV
                            If TypeOf objStyle Is IGraphicObjectPointStyle Then
                                DirectCast(objStyle, IGraphicObjectPointStyle).unEdPointStyle = DirectCast(objTables(_mJustEditedTable).DefaultStyle, IGraphicObjectPointStyle).unEdPointStyle
                            End If
                            If TypeOf objStyle Is IGraphicObjectEdgeStyle Then
                                DirectCast(objStyle, IGraphicObjectEdgeStyle).unEdEdgeStyle = DirectCast(objTables(_mJustEditedTable).DefaultStyle, IGraphicObjectEdgeStyle).unEdEdgeStyle
                            End If
                        Else
                            ' For text, the feature's own font is copied. If the table appears in
                            ' the plan without DrawAsDefault, that font is replaced by the table's
                            ' default font while keeping the feature's orientation. The colour
                            ' always becomes the highlight pen's, and the text is the feature's. A
                            ' style created without a Font is left as it is.
                            If TypeOf objStyle Is IGraphicObjectTextStyle Then
                                Dim textObjectStyle As IGraphicObjectTextStyle = DirectCast(objStyle, IGraphicObjectTextStyle)
                                If Not textObjectStyle.Font Is Nothing Then
                                    textObjectStyle.Font.Copy(DirectCast(objTables(_mJustEditedTable).Features(_mJustEditedIndex).Style, IGraphicObjectTextStyle).Font)
                                    For Each tableName As structCanvasTable In _mListOfTableNames
                                        If String.Equals(tableName.Name, _mJustEditedTable) AndAlso Not tableName.DrawAsDefault Then
                                            textObjectStyle.Font.Copy(DirectCast(objTables(_mJustEditedTable).DefaultStyle, IGraphicObjectTextStyle).Font)
                                            textObjectStyle.Font.Orientation = DirectCast(objTables(_mJustEditedTable).Features(_mJustEditedIndex).Style, IGraphicObjectTextStyle).Font.Orientation
                                            Exit For
                                        End If
                                    Next
                                    textObjectStyle.Font.Color = JustEditedObjectPen.Color
                                    textObjectStyle.Text = DirectCast(objTables(_mJustEditedTable).Features(_mJustEditedIndex).Style, IGraphicObjectTextStyle).Text
                                End If
                                textObjectStyle = Nothing
                            End If

                            ' Other tables keep the feature's own point or edge symbol under the
                            ' highlight pen and brush.
                            If TypeOf objStyle Is IGraphicObjectPointStyle Then
                                DirectCast(objStyle, IGraphicObjectPointStyle).unEdPointStyle = DirectCast(objTables(_mJustEditedTable).Features(_mJustEditedIndex).Style, IGraphicObjectPointStyle).unEdPointStyle
                            End If
                            If TypeOf objStyle Is IGraphicObjectEdgeStyle Then
                                DirectCast(objStyle, IGraphicObjectEdgeStyle).unEdEdgeStyle = DirectCast(objTables(_mJustEditedTable).Features(_mJustEditedIndex).Style, IGraphicObjectEdgeStyle).unEdEdgeStyle
                            End If
                        End If

                        ' Passing objStyle draws the feature with this highlight style in place of
                        ' its own.
                        Call RedrawFeature(hDc, objTables(_mJustEditedTable).Features(_mJustEditedIndex), _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, False, False, objStyle, False)
                    Else
                        'Nove zalozene prvky se muzou pretvaret v OV a v mezicase je nutne vycistit prpertyGrid z OD (protoze neexistuje prvek (byl smazan uzivatelem nebo je stale jen vytvoren))
                        unEdProperiesEditor.ClearPropertyGrid()
                    End If
                End If

                ' The help polygon and the objects in edit go above the highlight, with their
                ' vertexes shown.
                Call DrawHelpPolygon(hDc, True)

                ' The first and second selections are drawn last so they stay visible over
                ' everything else; an empty table name or index -1 means no selection.
                If _mFirstSelectedTable.Length > 0 AndAlso _mFirstSelectedIndex > -1 Then
                    DrawSelectedFirstSecondFeatures(hDc, _mFirstSelectedTable, _mFirstSelectedIndex)
                End If

                If _mSecondSelectedTable.Length > 0 AndAlso _mSecondSelectedIndex > -1 Then
                    DrawSelectedFirstSecondFeatures(hDc, _mSecondSelectedTable, _mSecondSelectedIndex)
                End If

                ' The legend needs this method's own bitmap; on a caller's Graphics it is not
                ' drawn.
                If bDrawLegendOfThematicMaps Then
                    If bDispose Then DrawThematicMapLegend(hDc, px_width)
                End If
            End If

            ' Only a Graphics created in this method is disposed.
            If bDispose Then hDc.Dispose()

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:Redraw", ex, "", "unEd")
        Finally
            ' Runs on success and on failure, so the redraw status text does not stay shown.
            objServis.ClearStatus()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the feature nearest to from_point among the shown tables for snapping, returns its
    ''' distance and fills pt, index and strTableName by reference. It returns -1 when point and
    ''' line snapping are both off and mouse_up is False, when there are no tables, or when no table
    ''' qualifies. With mouse_Snap only tables marked SnapMouse count. The search stops at the first
    ''' candidate that beats the best so far and lies within max_dist.
    ''' </summary>
    Friend Function GetClosestDistance(ByVal from_point As unEdPoint, ByRef pt As unEdPoint, ByRef index As Integer, ByRef strTableName As String, Optional ByVal max_dist As Double = 0.1, Optional ByVal mouse_Snap As Boolean = False, Optional ByVal mouse_up As Boolean = False) As Double 'Vraci default hodnotu pokud neni nalezena min vzdalenost (ale prirazeni se vsak provede)
        Const defValue As Double = -1
        GetClosestDistance = defValue

        Dim Distance As Double = defValue
        Try
            If Not (_mSnapModePoint OrElse _mSnapModeLine OrElse mouse_up) Then
                Return Distance
            End If

            If objTables.Count <= 0 OrElse _mListOfTableNames.Count <= 0 Then
                Return Distance
            End If

            ' Sized for every plan table and trimmed later to the ones actually chosen.
            Dim arrTableNames(_mListOfTableNames.Count - 1) As String
            Dim baStartIndex As Integer = 0
            Dim featType As enumFeatureType = enumFeatureType.Point
            ' Four passes gather tables by feature type in the order point, text, line, region, so
            ' point and text tables are searched first and win any early return.
            Do
                For Each tableName As structCanvasTable In _mListOfTableNames
                    If tableName.Show AndAlso objTables.ContainsKey(tableName.Name) Then
                        Dim bCont As Boolean = True
                        If mouse_Snap Then bCont = tableName.SnapMouse

                        If bCont AndAlso objTables(tableName.Name).FeatureType = featType Then
                            ' Point and text tables count only under point snapping or mouse_up.
                            ' Line and region tables count in every pass that reaches here, since
                            ' the early exit already required one of the three flags.
                            If objTables(tableName.Name).FeatureType = enumFeatureType.Point OrElse objTables(tableName.Name).FeatureType = enumFeatureType.enumText Then
                                If _mSnapModePoint OrElse mouse_up Then
                                    arrTableNames(baStartIndex) = tableName.Name
                                    baStartIndex += 1
                                End If
                            Else
                                arrTableNames(baStartIndex) = tableName.Name
                                baStartIndex += 1
                            End If
                        End If
                    End If
                Next

                If featType = enumFeatureType.Point Then
                    featType = enumFeatureType.enumText
                ElseIf featType = enumFeatureType.enumText Then
                    featType = enumFeatureType.Edge
                ElseIf featType = enumFeatureType.Edge Then
                    featType = enumFeatureType.Region
                Else
                    Exit Do
                End If
            Loop
            ' With no table chosen baStartIndex is 0, and ReDim to -1 leaves an empty array, which
            ' the next check catches.
            ReDim Preserve arrTableNames(baStartIndex - 1)

            If arrTableNames.Length <= 0 Then
                Return Distance
            End If

            ' Starting best distance, passed to each table's search as the running best.
            Distance = 1000000
            ' With only point snapping active (neither line snapping nor mouse_up) the tables
            ' search vertexes alone; otherwise segments are searched too.
            Dim bSearchOnlyVertexes As Boolean = Not (_mSnapModeLine OrElse mouse_up)

            Dim tmpPT As New unEdPoint
            Dim tmpDistance As Double = defValue
            Dim tmpCnt As Integer = -1

            For t As Integer = 0 To arrTableNames.Length - 1
                tmpDistance = objTables(arrTableNames(t)).GetClosestDistance(from_point, Distance, tmpPT, tmpCnt, bSearchOnlyVertexes)
                ' The first table always sets the result, and later ones replace it only when
                ' their distance is smaller. E.g. with max_dist 0.1, a point table at 0.5 is kept,
                ' then a line table at 0.05 replaces it and 0.05 is returned at once.
                If t = 0 OrElse Distance > tmpDistance Then
                    ' The running best is kept as an absolute value.
                    Distance = Math.Abs(tmpDistance)

                    pt.Copy(tmpPT)
                    strTableName = arrTableNames(t)
                    index = tmpCnt

                    If tmpDistance <= max_dist Then
                        Return tmpDistance
                    End If
                End If
            Next t

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:GetClosestDistance", ex, "", "unEd")
        End Try

        ' The best distance found, or -1 if the early checks ended the search.
        Return Distance
    End Function

    ''' <summary>
    ''' Sets the PictureBox cursor for the current working mode and resets the per-tool state. Icon
    ''' cursors are read from resource bytes through a MemoryStream; the default mode and the
    ''' thematic-value mode use stock cursors, and the 3D and DT modes leave the cursor as it is.
    ''' Edit, 3D and DT modes keep the objects in edit and the first and second selections; every
    ''' other mode clears them.
    ''' </summary>
    Friend Sub RefreshWorkingMode(ByVal picPic As PictureBox)
        Try
            Dim resetEditItems As Boolean = True

            Dim objICONmemStream As IO.MemoryStream = Nothing
            Select Case _mvarWorkingMode
                Case enumWorkingMode.wmNoMode '0
                    picPic.Cursor = Cursors.Default

                Case enumWorkingMode.ZoomIn '11
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdZoomIn)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmZoomOut '12
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdZoomOut)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.ZoomPan '13
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdPan)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmInfo '21
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdInfoEdit)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.InfoMeasure '22
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdInfoMeasure)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmSelect '31
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdSelect)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.SelectFeatureByPolygon '32
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdSelectByPolygon)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmSelectBetween '33
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdSelectBetween)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmSelectTreeUp, enumWorkingMode.wmSelectTreeDown '34, 35
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdSelectTree)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.unEdTurnThematicMapValue '36
                    picPic.Cursor = Cursors.Hand

                Case enumWorkingMode.wmAdd '41
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdAdd)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmEdit '51
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdEdit)
                    picPic.Cursor = New Cursor(objICONmemStream)

                    resetEditItems = False 'jde o editaci bodu, ktere se vybiraji ze _mListOfEditedObjects

                Case enumWorkingMode.unEd3dMode, enumWorkingMode.unEdDTMapMode '52, 53

                    ' The 3D and DT modes also keep the edit list and the selections, and set no
                    ' cursor.
                    resetEditItems = False
                Case enumWorkingMode.unEdDeleteMode '42
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdDelete)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmEditLineTrim '101
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdEditTrim)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmEditLineExtend '102
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdEditExtend)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmEditJoin '103
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdEditJoin)
                    picPic.Cursor = New Cursor(objICONmemStream)

                Case enumWorkingMode.wmEditCut '104
                    objICONmemStream = New IO.MemoryStream(My.Resources.unEdEditCut)
                    picPic.Cursor = New Cursor(objICONmemStream)

            End Select
            ' The previous icon cursor is disposed only if the PictureBox no longer shows it; in
            ' the 3D and DT modes the cursor is unchanged, so it survives.
            If Not _mModeCursor Is Nothing AndAlso Not _mModeCursor Is picPic.Cursor Then
                _mModeCursor.Dispose()
                _mModeCursor = Nothing
            End If
            ' A new icon cursor is remembered for later disposal, and the stream is closed once
            ' the Cursor object has been built from it.
            If Not objICONmemStream Is Nothing Then
                _mModeCursor = picPic.Cursor
                objICONmemStream.Dispose()
            End If
            ' These resets happen on every mode change, including the modes that keep edited
            ' objects.
            _mHlpZoom.Width = -100
            _mSnapTableName = ""
            _mHelpPolygon.Clear()

            If resetEditItems Then
                _mEditedTable = String.Empty
                _mEditedSubType = -999999 'Zruseni pri prechodu na dalsi nastroj
                _mListOfEditedObjects.Clear()

                ' The first and second selections are dropped together with the edit list.
                _mFirstSelectedTable = String.Empty
                _mFirstSelectedIndex = -1
                _mSecondSelectedTable = String.Empty
                _mSecondSelectedIndex = -1
            End If

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:RefreshWorkingMode", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Puts a table, and optionally one of its features, into edit; a Nothing or empty name does
    ''' nothing. When the table is already in edit and object_index is -1 or already in the edit
    ''' list, only the subtype changes. Otherwise the table and subtype are set and the feature is
    ''' appended to the edit list, while an index of -1 clears the list. In delete or edit mode the
    ''' user is then asked about the table's selected, enabled features.
    ''' </summary>
    Friend Sub SetEdited(ByVal table_name As String, Optional ByVal sub_type As Integer = -999999, Optional ByVal object_index As Integer = -1)
        Try

            If table_name Is Nothing OrElse Not table_name.Length > 0 Then Exit Sub

            Dim bWrite As Boolean = True
            If String.Equals(_mEditedTable, table_name) Then
                If object_index = -1 Then
                    _mEditedSubType = sub_type
                    bWrite = False
                ElseIf _mListOfEditedObjects.Count > 0 Then
                    For st As Integer = 0 To _mListOfEditedObjects.Count - 1
                        If _mListOfEditedObjects(st).EditedObject = object_index Then
                            _mEditedSubType = sub_type
                            bWrite = False
                            Exit For
                        End If
                    Next
                End If
            End If

            If bWrite Then
                ' ConRule_MakeSureIsPossibleToInsert runs for the table before any edit state
                ' changes.
                Call ConRule_MakeSureIsPossibleToInsert(table_name)

                _mEditedTable = table_name
                _mEditedSubType = sub_type

                If object_index > -1 Then
                    ' The entry keeps the feature's index and its GraphicObject. The list is not
                    ' cleared here, so the entry is appended to whatever the list already held.
                    _mListOfEditedObjects.Add(New structEditedObject(object_index, objTables(_mEditedTable).Features(object_index).GraphicObject))
                Else
                    _mListOfEditedObjects.Clear()
                End If

                If WorkingMode = enumWorkingMode.unEdDeleteMode OrElse WorkingMode = enumWorkingMode.wmEdit Then
                    ' The selected and enabled features of the table are the candidates in both
                    ' delete and edit mode.
                    Dim arrDeleteIDs As List(Of String) = objTables(table_name).SelectObjectIDs("SELECTED=True and ENABLED=True")
                    If Not arrDeleteIDs Is Nothing AndAlso arrDeleteIDs.Count > 0 Then
                        Dim intCntUB As Integer = arrDeleteIDs.Count - 1
                        If WorkingMode = enumWorkingMode.unEdDeleteMode Then
                            If MessageBox.Show(String.Format(unEdLanguage.UpdateLanguageOfItem("message.delete_selected_items_table"), table_name),
                                               unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                ' Deleting only sets Enabled to False on each feature; then the
                                ' main MDI form, found by name among the open forms, redraws
                                ' everything.
                                For t As Integer = 0 To intCntUB
                                    objTables(table_name).Feature(arrDeleteIDs(t)).Enabled = False
                                Next
                                DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
                            End If
                        ElseIf WorkingMode = enumWorkingMode.wmEdit Then
                            If MessageBox.Show("Přejete si editovat vybrané položky tabulky " & table_name & "?", unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                For t As Integer = 0 To intCntUB
                                    ' Each selected feature joins the edit list after any object
                                    ' added above.
                                    _mListOfEditedObjects.Add(New structEditedObject(objTables(table_name).Feature(arrDeleteIDs(t)).Index, objTables(table_name).Feature(arrDeleteIDs(t)).GraphicObject))
                                Next
                                DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
                            Else
                                ' Declining clears the whole edit list, including an object just
                                ' added from object_index.
                                _mListOfEditedObjects.Clear()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:SetEdited", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' True only when objects are in edit and none of them has a chosen vertex (EditedVertex above
    ''' -1); an empty list gives False. E.g. two objects with EditedVertex -1 and 2 give False.
    ''' </summary>
    Friend Function IsEdited() As Boolean
        IsEdited = False

        Try
            If _mListOfEditedObjects.Count > 0 Then
                Dim nextIsObject As Boolean = False
                For t As Integer = 0 To _mListOfEditedObjects.Count - 1
                    If _mListOfEditedObjects(t).EditedVertex > -1 Then
                        nextIsObject = True
                        Exit For
                    End If
                Next
                IsEdited = Not nextIsObject
            End If

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:IsEdited", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' Index of the first object in edit, or -1 when the list is empty; later entries are ignored.
    ''' </summary>
    Friend Function GetEditedObjectIndex() As Integer
        GetEditedObjectIndex = -1

        Try
            If _mListOfEditedObjects.Count > 0 Then
                GetEditedObjectIndex = _mListOfEditedObjects(0).EditedObject
            End If

        Catch ex As Exception
            GlobalWriteError("unEdCanvas:GetEditedObjectIndex", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' The vertexes being entered and the objects in edit, as a green line with a red outline; with
    ''' bDrawVertexes their vertexes too. A chosen vertex gets a red square.
    ''' </summary>
    Private Sub DrawHelpPolygon(ByVal hDc As Graphics, ByVal bDrawVertexes As Boolean)
        Try
            ' The help polygon is drawn first, then each object in edit, all with the same pens
            ' and brush.
            Dim lists As New List(Of List(Of unEdPoint))
            lists.Add(_mHelpPolygon)
            For Each eo As structEditedObject In _mListOfEditedObjects
                lists.Add(eo.GraphicObject.Vertexes)
            Next
            For Each v As List(Of unEdPoint) In lists
                ' Points are converted from plan units to pixels; a list with fewer than two
                ' points gets no line, since DrawLines needs at least two.
                Dim pts() As Point = v.Select(Function(q) UnitsToPixels(q)).ToArray()
                If pts.Length > 1 Then
                    ' The outer pen goes first and the inner pen on top of it, which gives the
                    ' outlined line.
                    hDc.DrawLines(_mEditOuterPen, pts)
                    hDc.DrawLines(_mEditInnerPen, pts)
                End If
                If bDrawVertexes Then
                    For Each p As Point In pts
                        ' Each vertex is marked with a 6x6 square centred on it.
                        hDc.FillRectangle(_mEditBrush, p.X - 3, p.Y - 3, 6, 6)
                    Next
                End If
            Next
            For Each eo As structEditedObject In _mListOfEditedObjects
                ' A chosen vertex gets a 10x10 outline centred on it.
                If eo.EditedVertex > -1 Then
                    Dim p As Point = UnitsToPixels(eo.GraphicObject.Vertex(eo.EditedVertex))
                    hDc.DrawRectangle(_mEditSimplePen, p.X - 5, p.Y - 5, 10, 10)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:DrawHelpPolygon", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws a first or second selected feature in its own style with the selection pen and brush.
    ''' </summary>
    Private Sub DrawSelectedFirstSecondFeatures(ByVal hDc As Graphics, ByVal table_name As String, ByVal index As Integer)
        Try
            ' A new style is filled from the feature's own, so the feature's stored style stays
            ' unchanged; point and text styles keep their own look.
            Dim f As IFeature = objTables(table_name).Features(index)
            Dim objStyle As IGraphicObjectStyle = CreateNewGraphicObjectStyle(f.GraphicObject.Type)
            If f.Style IsNot Nothing Then objStyle.Copy(f.Style)
            ' Lines take the selection pen; regions take the selection pen for the outline and the
            ' selection brush for the fill.
            If TypeOf objStyle Is IGraphicObjectEdgeStyle Then DirectCast(objStyle, IGraphicObjectEdgeStyle).Pen = SelectedObjectPen
            If TypeOf objStyle Is IGraphicObjectRegionStyle Then
                DirectCast(objStyle, IGraphicObjectRegionStyle).Pen = SelectedObjectPen
                DirectCast(objStyle, IGraphicObjectRegionStyle).Brush = SelectedObjectBrush
            End If
            RedrawFeature(hDc, f, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate, _mdblCurrentScale, _mNoPixelsInMM, False, False, objStyle, False)
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:DrawSelectedFirstSecondFeatures", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' At the right edge, for each shown table drawn by a thematic map: the map's name over one row
    ''' per range, its symbol and its description. Rows are 5 mm high.
    ''' </summary>
    Private Sub DrawThematicMapLegend(ByVal hDc As Graphics, ByVal px_width As Integer)
        Try
            ' Worked sizes at 4 pixels per mm: a row is 20 px, the legend starts 240 px (12 rows)
            ' left of the right edge and 10 px below the top margin, and the font is 12 px.
            Dim row_height As Integer = CInt(5 * _mNoPixelsInMM)
            Dim x As Integer = _mvarMarginXY.X + px_width - 12 * row_height
            Dim y As Integer = _mvarMarginXY.Y + row_height \ 2
            Using fnt As New Font("Arial", CSng(3 * _mNoPixelsInMM), FontStyle.Regular, GraphicsUnit.Pixel)
                For Each tableName As structCanvasTable In _mListOfTableNames
                    ' Only shown, loaded tables drawn through a thematic map get an entry.
                    If Not tableName.Show OrElse tableName.DrawAsDefault OrElse tableName.ThematicMapName.Length = 0 OrElse Not objTables.ContainsKey(tableName.Name) Then Continue For
                    For Each tm As structThematicMap In objThematicMaps
                        ' The map is matched by name and source table, as in Redraw, and only the
                        ' first match is drawn.
                        If String.Equals(tm.name, tableName.ThematicMapName) AndAlso String.Equals(tm.src_table, tableName.Name) Then
                            hDc.DrawString(String.Format("{0} ({1})", tm.name, objTables(tableName.Name).Description), fnt, Brushes.Black, x, y)
                            For i As Integer = 0 To tm.RangeArray.Length - 1
                                ' Each range moves one row down before its symbol and description
                                ' are drawn.
                                y += row_height
                                ' The sample symbol depends on the table's feature type: a point
                                ' centred in the row, a one-row-long line at mid height, or a box
                                ' inset 2 px at top and bottom. Text tables get only the
                                ' description.
                                Select Case objTables(tableName.Name).FeatureType
                                    Case enumFeatureType.Point
                                        RedrawFeature_Point(hDc, tm.RangeArray(i).Style, enumGraphicObjectType.POINT, {New Point(x + row_height \ 2, y + row_height \ 2)}, _mNoPixelsInMM / 100, 1000, _mNoPixelsInMM, True)
                                    Case enumFeatureType.Edge
                                        RedrawFeature_Polyline(hDc, tm.RangeArray(i).Style, enumGraphicObjectType.UsekObjekt, {New Point(x, y + row_height \ 2), New Point(x + row_height, y + row_height \ 2)}, _mNoPixelsInMM / 100, 1000, _mNoPixelsInMM, False, True, False)
                                    Case enumFeatureType.Region
                                        RedrawFeature_Polygon(hDc, tm.RangeArray(i).Style, enumGraphicObjectType.BOX, {New Point(x, y + 2), New Point(x + row_height, y + row_height - 2)}, _mNoPixelsInMM / 100, 1000, _mNoPixelsInMM, True)
                                End Select
                                ' The description starts 5 px right of the one-row-wide symbol.
                                hDc.DrawString(tm.RangeArray(i).description, fnt, Brushes.Black, x + row_height + 5, y)
                            Next
                            ' A two-row gap separates this map from the next table's.
                            y += 2 * row_height
                            Exit For
                        End If
                    Next
                Next
            End Using
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:DrawThematicMapLegend", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Deselects every feature of the plan's tables, and the first and second selected features.
    ''' </summary>
    Friend Sub ClearSelection()
        Try
            For Each tableName As structCanvasTable In _mListOfTableNames
                ' Tables listed in the plan but not loaded are skipped.
                If objTables.ContainsKey(tableName.Name) Then objTables(tableName.Name).SetSelectedAllFeatures(False)
            Next
            _mFirstSelectedTable = String.Empty
            _mFirstSelectedIndex = -1
            _mSecondSelectedTable = String.Empty
            _mSecondSelectedIndex = -1
            ' The main MDI form, found by name, redraws so the cleared selection disappears at
            ' once.
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:ClearSelection", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the geometry of the objects in edit back to their features, updates their connections
    ''' by the connectivity rules, and highlights the last one.
    ''' </summary>
    Friend Sub EditSave()
        Try
            ' Nothing happens unless the edited table is loaded.
            If Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            For t As Integer = 0 To _mListOfEditedObjects.Count - 1
                Dim f As IFeature = objTables(_mEditedTable).Features(_mListOfEditedObjects(t).EditedObject)
                ' The edited copy's vertexes are written into the stored feature first, and only
                ' then are its connections updated, so they follow the new geometry.
                SetValueOfGraphicObjectVertexes(_mListOfEditedObjects(t).GraphicObject.Vertexes, f, True)
                DirectCast(f, clsFeature).UpdateListOfConnectedFeatures_ByConnectivityRules(False, True)
                ' Set on each pass, so the last object in the list is the one Redraw highlights.
                _mJustEditedTable = _mEditedTable
                _mJustEditedIndex = f.Index
            Next
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:EditSave", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a vertex on the segment of an object in edit nearest to the pixel point pt, the
    ''' closing segment of a region included.
    ''' </summary>
    Friend Sub EditInsertPoint(ByVal picPic As PictureBox, ByVal pt As Point)
        Try
            If Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            Dim p As New unEdPoint
            ' The pixel position is turned into plan units with the current zoom, margin and
            ' scale.
            RecalculatePixelsToUnits(pt.X, pt.Y, p.X, p.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)
            ' Regions get one extra segment, from the last vertex back to the first.
            Dim closing As Integer = If(objTables(_mEditedTable).FeatureType = enumFeatureType.Region, 1, 0)
            Dim go As IGraphicObject = Nothing
            Dim seg As Integer = -1
            Dim best As Double = Double.MaxValue
            Dim cp As New unEdPoint
            Dim foot As New unEdPoint
            For Each eo As structEditedObject In _mListOfEditedObjects
                Dim v As List(Of unEdPoint) = eo.GraphicObject.Vertexes
                ' Segment i runs from v(i) to v(i+1), with the Mod wrapping the closing segment of
                ' a region. E.g. a 4-vertex region tests 0-1, 1-2, 2-3 and 3-0, while a 4-vertex
                ' line tests only the first three.
                For i As Integer = 0 To v.Count - 2 + closing
                    ' The distance is taken as absolute, and cp is read as the point on the
                    ' segment nearest p, which becomes the new vertex.
                    Dim d As Double = Math.Abs(PointToLineDistance(v(i), v((i + 1) Mod v.Count), p, cp))
                    If d < best Then
                        best = d
                        go = eo.GraphicObject
                        seg = i
                        foot.Copy(cp)
                    End If
                Next
            Next
            ' With no object in edit there is no segment, and nothing changes.
            If go Is Nothing Then Exit Sub
            ' The point goes between v(seg) and v(seg+1); on a region's closing segment it is
            ' appended after the last vertex.
            go.Vertexes.Insert(seg + 1, foot)
            go.ExtendsRefresh()
            ' Redrawn into the memory bitmap and the PictureBox refreshed, so the new vertex shows
            ' at once.
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:EditInsertPoint", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the vertex of an object in edit nearest to the pixel point pt, unless a line would
    ''' keep fewer than two vertexes or a region fewer than three.
    ''' </summary>
    Friend Sub EditDeletePoint(ByVal picPic As PictureBox, ByVal pt As Point)
        Try
            If Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            Dim p As New unEdPoint
            RecalculatePixelsToUnits(pt.X, pt.Y, p.X, p.Y, _mvarZoomRect, _mvarMarginXY, _mdblScaleRate)
            ' Minimum vertex count to keep: three for regions, two otherwise.
            Dim minimum As Integer = If(objTables(_mEditedTable).FeatureType = enumFeatureType.Region, 3, 2)
            Dim go As IGraphicObject = Nothing
            Dim index As Integer = -1
            Dim best As Double = Double.MaxValue
            For Each eo As structEditedObject In _mListOfEditedObjects
                For i As Integer = 0 To eo.GraphicObject.NumberOfVertexes - 1
                    ' The nearest vertex is sought over every object in edit; on a tie the first
                    ' one found is kept.
                    If PointToPointDistance(eo.GraphicObject.Vertex(i), p) < best Then
                        best = PointToPointDistance(eo.GraphicObject.Vertex(i), p)
                        go = eo.GraphicObject
                        index = i
                    End If
                Next
            Next
            ' E.g. a region with 3 vertexes keeps them all, while one with 4 drops to 3.
            If go Is Nothing OrElse go.NumberOfVertexes <= minimum Then Exit Sub
            go.VertexRemove(index)
            go.ExtendsRefresh()
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:EditDeletePoint", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the lines in edit round, their vertexes and their start and end connections.
    ''' </summary>
    Friend Sub EditReverse()
        Try
            If Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            For t As Integer = 0 To _mListOfEditedObjects.Count - 1
                ' Nothing happens unless the edited table is loaded; the objects are reversed in
                ' list order.
                DirectCast(objTables(_mEditedTable).Features(_mListOfEditedObjects(t).EditedObject), clsFeature).SwapConnections()
            Next
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:EditReverse", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Asks for the new length of the line in edit, offering its present one.
    ''' </summary>
    Friend Sub EditSetLength()
        Try
            ' Only the first object in edit is used, and only for line tables.
            If _mListOfEditedObjects.Count = 0 OrElse Not objTables.ContainsKey(_mEditedTable) Then Exit Sub
            If objTables(_mEditedTable).FeatureType <> enumFeatureType.Edge Then Exit Sub
            Dim f As IFeature = objTables(_mEditedTable).Features(_mListOfEditedObjects(0).EditedObject)
            Dim new_length As Single
            ' The offered value is the current length rounded to two decimals. Cancel, text that
            ' does not parse, and zero or negative lengths all leave the line as it is.
            If Single.TryParse(InputBox(unEdLanguage.UpdateLanguageOfItem("unEdFrmPlan.ctxMenuEditSetLength.Text"), , _
                                        Math.Round(LengthOfPolyline(f.GraphicObject), 2).ToString), new_length) AndAlso new_length > 0 Then
                DirectCast(f, clsFeature).SetLineLength(new_length, True)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:EditSetLength", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Feature highlighted as just edited, or Nothing when none is set or its index lies outside
    ''' the table's features.
    ''' </summary>
    Friend Function GetJustEditedObject() As IFeature
        If _mJustEditedIndex > -1 AndAlso objTables.ContainsKey(_mJustEditedTable) AndAlso _mJustEditedIndex < objTables(_mJustEditedTable).Features.Count Then
            Return objTables(_mJustEditedTable).Features(_mJustEditedIndex)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' IsJustEdited highlights the feature; False removes its highlight, if it is the one shown.
    ''' </summary>
    Friend Sub SetJustEditedObject(ByVal picPic As PictureBox, ByVal table_name As String, ByVal object_index As Integer, Optional ByVal IsJustEdited As Boolean = False)
        Try
            ' Setting always redraws. Clearing redraws only when this exact feature was the
            ' highlighted one, and any other call returns without a redraw.
            If IsJustEdited Then
                _mJustEditedTable = table_name
                _mJustEditedIndex = object_index
            ElseIf String.Equals(_mJustEditedTable, table_name) AndAlso _mJustEditedIndex = object_index Then
                _mJustEditedTable = ""
                _mJustEditedIndex = -1
            Else
                Exit Sub
            End If
            Redraw(picPic.Width, picPic.Height, 0, Nothing, False)
            picPic.Refresh()
        Catch ex As Exception
            GlobalWriteError("unEdCanvas:SetJustEditedObject", ex, "", "unEd")
        End Try
    End Sub

End Class
