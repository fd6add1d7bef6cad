' A form that plots time series with ZedGraph in one of two modes. In the first mode it shows a
' measured series beside the matching computed result series for one comparison key. In the second
' it shows a single computed result series for a chosen feature and series type. One of the two
' Set functions must run before the form is shown: it resets all selection state, checks the
' shared unEdBOBOMain collections for data and stores the key, location and series index. The
' Shown handler then calls the drawing routine for the stored mode. Each drawing routine also adds
' copy menu entries, whose click handler writes the chosen series to the clipboard as
' tab-separated time/value lines.
Imports ZedGraph

Friend Class unEdBOBOGraph

    ''' <summary>
    ''' Selects which drawing routine the Shown handler runs; it is set only by the two Set
    ''' functions.
    ''' </summary>
    Private Enum enumWhatToShow
        TSDataToCompare
        TSDataResult
    End Enum

    ''' <summary>
    ''' Key into TSCompareDef and TSDataMeasured; it stays empty unless SetTSDataToCompare found
    ''' something to show.
    ''' </summary>
    Private _mTSKey As String = String.Empty
    ''' <summary>
    ''' Struct type and name used as the key into TSDataResult; it keeps its default value unless a
    ''' result series was found.
    ''' </summary>
    Private _mTSKeyLocation As New structTSLocation
    ''' <summary>
    ''' Position of the requested series type in the result entry's TSType list, reused as the index
    ''' into the same entry's TSData; -1 means no result series is selected.
    ''' </summary>
    Private _mTSIndex As Integer = -1

    ''' <summary>
    ''' Availability flags computed by the Set functions; the Shown handler and the drawing routines
    ''' draw nothing while both are False.
    ''' </summary>
    Private _mTSDataMeasuredShow As Boolean = False
    Private _mTSDataResultShow As Boolean = False
    Private _mWhatToShow As enumWhatToShow = enumWhatToShow.TSDataToCompare

    Public Sub New()

        ' Toto volání je vyžadováno návrhářem.
        InitializeComponent()

        ' Přidejte všechny inicializace až za volání funkce InitializeComponent().
        unEdBOBOMain.UpdateLanguageOfForm(Me)

    End Sub

    ''' <summary>
    ''' In compare mode either flag is enough to draw, while result mode needs the result flag. If
    ''' no Set function returned True, both flags are False and the graph stays empty.
    ''' </summary>
    Private Sub unEdBOBOGraph_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        If _mWhatToShow = enumWhatToShow.TSDataToCompare AndAlso (_mTSDataMeasuredShow OrElse _mTSDataResultShow) Then
            ShowTSDataToCompare()
        ElseIf _mWhatToShow = enumWhatToShow.TSDataResult AndAlso _mTSDataResultShow Then
            ShowTSDataResult()
        End If

    End Sub

    ''' <summary>
    ''' Handles the copy menu entries added by the drawing routines, telling them apart by the Name
    ''' each routine assigned. Every output row is "dd.MM.yyyy HH:mm:ss", a tab, then the value; an
    ''' OA date whose fraction is .5 prints the time part as 12:00:00.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As EventArgs)

        Try
            ' Exact type comparison, so a class derived from ToolStripMenuItem would not match and
            ' nothing would be copied.
            If sender.GetType Is GetType(ToolStripMenuItem) Then
                ' The clipboard is emptied before the text is built, so if reading the series
                ' throws, the clipboard is left empty rather than holding stale text.
                Clipboard.Clear()
                Dim txt As New System.Text.StringBuilder
                Dim clicked_item_name As String = CType(sender, ToolStripMenuItem).Name

                ' TSDataMeasured(key)(0) holds OA-date times and (1) holds the values, paired by
                ' the same index i.
                If clicked_item_name = unEdBOBOMain.TSCompareHeader.measured_TS Then
                    'zobrazení naměřených dat
                    For i As Integer = 0 To unEdBOBOMain.TSDataMeasured(_mTSKey)(0).Count - 1
                        txt.AppendLine(String.Format("{0:dd.MM.yyyy HH:mm:ss}{2}{1}", Date.FromOADate(unEdBOBOMain.TSDataMeasured(_mTSKey)(0)(i)), unEdBOBOMain.TSDataMeasured(_mTSKey)(1)(i), vbTab))
                    Next
                ElseIf clicked_item_name = unEdBOBOMain.TSCompareHeader.compared_TS OrElse clicked_item_name = _mTSKeyLocation.StructName Then
                    'zobrazení zrovnávaných dat
                    For i As Integer = 0 To unEdBOBOMain.TSTimeResult.Count - 1
                        txt.AppendLine(String.Format("{0:dd.MM.yyyy HH:mm:ss}{2}{1}", Date.FromOADate(unEdBOBOMain.TSTimeResult.Item(i)), unEdBOBOMain.TSDataResult.Item(_mTSKeyLocation).TSData.Item(_mTSIndex)(i), vbTab))
                    Next
                End If

                Clipboard.SetText(txt.ToString)
            End If
        Catch ex As Exception
            ' The error is logged with the sender's text and not rethrown, so a failed copy only
            ' leaves the clipboard cleared.
            GlobalWriteError("unEdBOBOGraph:MenuItem_Click", ex, sender.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when measured data, result data or both exist for the key. On False every field
    ''' stays in its reset state, so a later Shown event draws nothing. Result data counts only if
    ''' TSDataResult holds the location named by TSCompareDef(key).compared_TS_name and that entry's
    ''' TSType list contains the compared series type.
    ''' </summary>
    Public Function SetTSDataToCompare(ByVal key As String) As Boolean

        ' Resetting first ensures nothing from an earlier selection survives into this one.
        _mTSKey = String.Empty
        _mTSKeyLocation = New structTSLocation
        _mTSIndex = -1
        _mTSDataMeasuredShow = False
        _mTSDataResultShow = False
        _mWhatToShow = enumWhatToShow.TSDataToCompare

        If Not unEdBOBOMain.TSDataMeasured Is Nothing AndAlso unEdBOBOMain.TSDataMeasured.ContainsKey(key) Then
            _mTSDataMeasuredShow = True
        End If

        ' Node is only a placeholder; the next line replaces the struct type with one derived from
        ' the compared series type, so the dictionary lookup uses the derived type.
        Dim sl_result As New structTSLocation(enumStructType.Node, unEdBOBOMain.TSCompareDef(key).compared_TS_name)
        sl_result.StructType = unEdBOBOMain.GetStructTypeFromTSType(unEdBOBOMain.TSCompareDef(key).compared_TS_enum_type)
        If Not unEdBOBOMain.TSDataResult Is Nothing AndAlso unEdBOBOMain.TSDataResult.ContainsKey(sl_result) AndAlso unEdBOBOMain.TSDataResult(sl_result).TSType.IndexOf(unEdBOBOMain.TSCompareDef(key).compared_TS_enum_type) >= 0 Then
            _mTSDataResultShow = True
        End If

        'pokud je co zobrazit tak data nasazuji
        If _mTSDataMeasuredShow OrElse _mTSDataResultShow Then
            ' The key is stored only when there is something to draw. The location and index are
            ' filled only for result data, so with measured data alone _mTSIndex stays -1.
            _mTSKey = key
            If _mTSDataResultShow Then
                _mTSKeyLocation = New structTSLocation(sl_result.StructType, sl_result.StructName)
                ' IndexOf returns the first matching position; it was already checked to be >= 0
                ' above.
                _mTSIndex = unEdBOBOMain.TSDataResult(sl_result).TSType.IndexOf(unEdBOBOMain.TSCompareDef(key).compared_TS_enum_type)
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same reset-then-check pattern as SetTSDataToCompare, but the location comes from the
    ''' feature's sellaTiaID and its derived struct type, and measured data is never considered.
    ''' Returns True only when that location has a series of ts_type.
    ''' </summary>
    Public Function SetTSDataResult(ByVal fStruct As sellaTia.TypeLib.IFeature, ByVal ts_type As enumTSType) As Boolean

        _mTSKey = String.Empty
        _mTSKeyLocation = New structTSLocation
        _mTSIndex = -1
        _mTSDataMeasuredShow = False
        _mTSDataResultShow = False
        _mWhatToShow = enumWhatToShow.TSDataResult

        Dim sl_result As New structTSLocation(enumStructType.Node, fStruct.sellaTiaID)
        sl_result.StructType = unEdBOBOMain.GetStructTypeFromFeature(fStruct)
        If Not unEdBOBOMain.TSDataResult Is Nothing AndAlso unEdBOBOMain.TSDataResult.ContainsKey(sl_result) AndAlso unEdBOBOMain.TSDataResult(sl_result).TSType.IndexOf(ts_type) >= 0 Then
            _mTSDataResultShow = True
            _mTSKeyLocation = New structTSLocation(sl_result.StructType, sl_result.StructName)
            _mTSIndex = unEdBOBOMain.TSDataResult(sl_result).TSType.IndexOf(ts_type)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Draws the compare view. It starts from generic localized title and axis texts. For each
    ''' known compared series type it replaces the y label and appends the node or pipe text plus
    ''' the compared name to the title; for example MOUSE_LinkDischarge on "P12" gives
    ''' "&lt;title&gt;, &lt;pipe&gt; P12". A type not listed keeps the generic value label and the
    ''' bare title.
    ''' </summary>
    Private Sub ShowTSDataToCompare()

        Try

            ' Old curves are removed so repeated calls do not stack series on the pane.
            zg.GraphPane.CurveList.Clear()

            If _mTSDataMeasuredShow OrElse _mTSDataResultShow Then 'jsou data na zobrazení, udělám legendu

                'nadpis
                Dim title As String = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.Text")
                Dim label_x As String = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.time")
                Dim label_y As String = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.value")

                ' If the key is missing from TSCompareDef, the switch is skipped and the generic
                ' texts are used.
                If Not unEdBOBOMain.TSCompareDef Is Nothing AndAlso unEdBOBOMain.TSCompareDef.ContainsKey(_mTSKey) Then

                    Select Case unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_enum_type

                        Case enumTSType.MOUSE_NodeWaterLevel, enumTSType.MOUSE_LinkUpstrWaterLevel, enumTSType.MOUSE_LinkDwnstrWaterLevel
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_level")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.MOUSE_LinkDischarge
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.mouse_flow")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.MOUSE_LinkVelocity
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.velocity")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_NodeDemand
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_demand")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_NodeHead
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_head")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_NodePressure
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_pressure")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_NodeWaterQuality
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_quality")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_LinkFlow
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.epanet_flow")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_LinkVelocity
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.velocity")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_LinkHeadloss
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.head_loss")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                        Case enumTSType.EPANET_LinkWaterQuality
                            label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_quality")
                            title &= ", " & unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe") & " " & unEdBOBOMain.TSCompareDef(_mTSKey).compared_TS_name

                    End Select

                End If

                'nastavení charakteristických vlastností grafu
                Dim my_pane As GraphPane = zg.GraphPane

                With my_pane
                    .Title.Text = title

                    .XAxis.Title.Text = label_x
                    .XAxis.MajorGrid.IsVisible = True
                    ' The x values are OA dates, which ZedGraph's Date axis reads directly.
                    .XAxis.Type = AxisType.Date

                    .YAxis.Title.Text = label_y
                    .YAxis.MajorGrid.IsVisible = True

                    .Y2Axis.IsVisible = False

                    'zobrazení naměřených dat
                    If _mTSDataMeasuredShow Then

                        ' A copy entry is added for each curve drawn. The newly added item is the
                        ' last one in the collection, and its Name is set so MenuItem_Click can
                        ' recognise it.
                        mnuCopy.DropDownItems.Add(unEdBOBOMain.TSCompareHeader.measured_TS, Nothing, New EventHandler(AddressOf MenuItem_Click))
                        Dim mnuItem As ToolStripItem = mnuCopy.DropDownItems.Item(mnuCopy.DropDownItems.Count - 1)
                        mnuItem.Name = unEdBOBOMain.TSCompareHeader.measured_TS

                        Dim l_pt_list As New PointPairList()
                        ' The two lists are handed over as parallel arrays, time from index 0 and
                        ' value from index 1.
                        l_pt_list.Add(unEdBOBOMain.TSDataMeasured(_mTSKey)(0).ToArray, unEdBOBOMain.TSDataMeasured(_mTSKey)(1).ToArray)

                        ' The measured series is a thin blue line, and the result series below is
                        ' a thicker black one, so the two can be told apart where they overlap.
                        Dim my_curve As LineItem = my_pane.AddCurve(unEdBOBOMain.TSCompareHeader.measured_TS, l_pt_list, Color.Blue, SymbolType.None)
                        my_curve.Line.Width = 1

                    End If

                    'zobrazení zrovnávaných dat
                    If _mTSDataResultShow Then
                        mnuCopy.DropDownItems.Add(unEdBOBOMain.TSCompareHeader.compared_TS, Nothing, New EventHandler(AddressOf MenuItem_Click))
                        Dim mnuItem As ToolStripItem = mnuCopy.DropDownItems.Item(mnuCopy.DropDownItems.Count - 1)
                        mnuItem.Name = unEdBOBOMain.TSCompareHeader.compared_TS

                        Dim l_pt_list As New PointPairList()
                        ' Result values are stored as Single and converted to Double for ZedGraph.
                        ' Their times come from the shared TSTimeResult rather than from the entry
                        ' itself.
                        Dim y_vals() As Double = unEdBOBOMain.GetDoubleArrayFromListOfSingle(unEdBOBOMain.TSDataResult(_mTSKeyLocation).TSData(_mTSIndex))
                        l_pt_list.Add(unEdBOBOMain.TSTimeResult.ToArray(), y_vals)
                        Dim my_curve As LineItem = my_pane.AddCurve(unEdBOBOMain.TSCompareHeader.compared_TS, l_pt_list, Color.Black, SymbolType.None)
                        my_curve.Line.Width = 2
                    End If
                    ' The legend is shown because this view can hold two curves.
                    .Legend.IsVisible = True
                End With

                ' AxisChange recalculates the axis ranges from the new curves, and Invalidate
                ' repaints; without AxisChange the scale would not fit the new data.
                zg.AxisChange()
                zg.Invalidate()
            End If

        Catch ex As Exception
            ' Any failure while drawing is logged, and the graph may then be partly built.
            GlobalWriteError("unEdBOBOGraph:SetDataToGraph", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Draws the single result series. Unlike the compare view it has no error handler, and it
    ''' checks the location against TSDataResult again before reading it. The title is built from
    ''' the struct kind, the struct name and the series type name.
    ''' </summary>
    Private Sub ShowTSDataResult()

        zg.GraphPane.CurveList.Clear()

        If _mTSDataResultShow AndAlso unEdBOBOMain.TSDataResult.ContainsKey(_mTSKeyLocation) Then 'jsou data na zobrazení, udělám legendu

            'nadpis
            Dim title As String = _mTSKeyLocation.StructName
            Dim label_x As String = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.time")
            Dim label_y As String = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.value")

            Select Case unEdBOBOMain.TSDataResult(_mTSKeyLocation).TSType(_mTSIndex)

                Case enumTSType.MOUSE_NodeWaterLevel, enumTSType.MOUSE_LinkUpstrWaterLevel, enumTSType.MOUSE_LinkDwnstrWaterLevel
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_level")
                    ' The word is picked by struct type, so water level on a link is titled as a
                    ' pipe.
                    Select Case _mTSKeyLocation.StructType
                        Case enumStructType.Node
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node")
                        Case enumStructType.Link 'link nemá hladinu, ale jsem zde většinou kvůli tomu, že test vysazuje ve sweru a ve vertexu
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")
                    End Select

                Case enumTSType.MOUSE_LinkDischarge
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.mouse_flow")
                    ' Discharge is the only type whose word depends on four struct kinds; for
                    ' example a weir "W1" gives "<weir> W1 (MOUSE_LinkDischarge)".
                    Select Case _mTSKeyLocation.StructType
                        Case enumStructType.Link
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")
                        Case enumStructType.Weir
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.weir")
                        Case enumStructType.Pump
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pump")
                        Case enumStructType.Orifice
                            title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.orifice")
                    End Select

                Case enumTSType.MOUSE_LinkVelocity
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.velocity")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")

                Case enumTSType.EPANET_NodeDemand
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_demand")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node")

                Case enumTSType.EPANET_NodeHead
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_head")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node")

                Case enumTSType.EPANET_NodePressure
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node_pressure")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node")

                Case enumTSType.EPANET_NodeWaterQuality
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_quality")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.node")

                Case enumTSType.EPANET_LinkFlow
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.epanet_flow")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")

                Case enumTSType.EPANET_LinkVelocity
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.velocity")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")

                Case enumTSType.EPANET_LinkHeadloss
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.head_loss")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")

                Case enumTSType.EPANET_LinkWaterQuality
                    label_y = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.water_quality")
                    title = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOGraph.pipe")

            End Select

            ' The enum name in parentheses tells the series type even when several types share one
            ' y label.
            title = String.Format("{0} {1} ({2})", title, _mTSKeyLocation.StructName, unEdBOBOMain.TSDataResult(_mTSKeyLocation).TSType(_mTSIndex).ToString)

            'nastavení charakteristických vlastností grafu
            Dim my_pane As GraphPane = zg.GraphPane

            With my_pane
                .Title.Text = title

                .XAxis.Title.Text = label_x
                .XAxis.MajorGrid.IsVisible = True
                .XAxis.Type = AxisType.Date

                .YAxis.Title.Text = label_y
                .YAxis.MajorGrid.IsVisible = True

                .Y2Axis.IsVisible = False

                'zobrazení dat
                mnuCopy.DropDownItems.Add(_mTSKeyLocation.StructName, Nothing, New EventHandler(AddressOf MenuItem_Click))
                Dim mnuItem As ToolStripItem = mnuCopy.DropDownItems.Item(mnuCopy.DropDownItems.Count - 1)
                mnuItem.Name = _mTSKeyLocation.StructName

                Dim l_pt_list As New PointPairList()
                Dim y_vals() As Double = unEdBOBOMain.GetDoubleArrayFromListOfSingle(unEdBOBOMain.TSDataResult(_mTSKeyLocation).TSData(_mTSIndex))
                l_pt_list.Add(unEdBOBOMain.TSTimeResult.ToArray(), y_vals)
                Dim my_curve As LineItem = my_pane.AddCurve(_mTSKeyLocation.StructName, l_pt_list, Color.Black, SymbolType.None)
                my_curve.Line.Width = 2
                ' With one curve whose name is already in the title, the legend is hidden.
                .Legend.IsVisible = False
            End With

            ' As in the compare view, the axes are rescaled before the repaint so the new series
            ' fits.
            zg.AxisChange()
            zg.Invalidate()
        End If

    End Sub

End Class
