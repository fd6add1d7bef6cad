' Draws how height relates to one chosen quantity on the zgHWSPR ZedGraph chart. FillGraphHWSPR
' clears the old curves. Only when both arrays hold data does it pass them to FillGraph_OneCurve,
' with the quantity as X and height as Y. It then labels the chart from the cbHWSPR selection and
' the profile name, rescales the axes and repaints. Any exception is passed to GlobalWriteError
' instead of being raised.
Partial Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

#Region "GRAFY HWSPR"

    Private Sub FillGraphHWSPR(ByVal arrH() As Double,
                                ByVal arrWSPRVQ() As Double)
        Try
            ' Clearing comes before the emptiness check, so missing or empty input leaves a blank
            ' chart rather than the previous curve.
            zgHWSPR.GraphPane.CurveList.Clear()
            If Not arrH Is Nothing AndAlso arrH.Length > 0 AndAlso _
                Not arrWSPRVQ Is Nothing AndAlso arrWSPRVQ.Length > 0 Then


                With zgHWSPR.GraphPane

                    ' The arguments are swapped relative to the array names: arrWSPRVQ becomes the
                    ' x values and arrH the y values, so height runs up the vertical axis.
                    FillGraph_OneCurve(arrWSPRVQ, arrH, zgHWSPR.GraphPane, _
                                       cbHWSPR.SelectedItem.ToString)


                    ' The cases must follow the order of the items in cbHWSPR. Any index other
                    ' than 0 to 5 leaves the X axis title as it was.
                    Select Case cbHWSPR.SelectedIndex
                        Case 0
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_width")
                        Case 1
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_area")
                        Case 2
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_circumreference")
                        Case 3
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_radius")
                        Case 4
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_velocity")
                        Case 5
                            .XAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height_flow")

                    End Select

                    With zgHWSPR.GraphPane

                        'Title
                        .Title.Text = String.Format("{0} ({1})", cbHWSPR.SelectedItem.ToString, _
                                                   txtProfileName.Text)
                        'X Axis
                        .XAxis.MajorGrid.IsVisible = True

                        'Y Axis
                        .YAxis.Title.Text = UpdateLanguageOfTextItem("relation_title_height")
                        .YAxis.MajorGrid.IsVisible = True

                        'Y2 Axis

                        .Y2Axis.IsVisible = False

                        'Legend
                        .Legend.IsVisible = False
                    End With

                    ' AxisChange recomputes the axis ranges from the new curve, and Invalidate
                    ' then asks the control to repaint with them.
                    Me.zgHWSPR.AxisChange()
                    Me.zgHWSPR.Invalidate()
                End With
            End If

        Catch ex As Exception
            Call GlobalWriteError("sellaTiaObvebexUsek:FillGraphHWSPR", ex, "")

        End Try
    End Sub

    Private Function FillGraph_OneCurve(ByVal x() As Double,
                                        ByVal y As Double(),
                                        ByVal zgPane As ZedGraph.GraphPane,
                                        Optional ByVal curve_name As String = "",
                                        Optional ByVal curve_width As Single = 1,
                                        Optional ByVal symbol_type As ZedGraph.SymbolType =
                                        ZedGraph.SymbolType.Circle,
                                        Optional ByVal symbol_size As Single = 7) _
                                        As ZedGraph.LineItem


        ' The list pairs x(i) with y(i) by index to build the points.
        Dim list As New ZedGraph.PointPairList(x, y)


        ' The curve is added to the given pane in blue with white-filled symbols. The returned
        ' LineItem lets a caller adjust it further.
        Dim myCurve As ZedGraph.LineItem = zgPane.AddCurve(curve_name, list, Color.Blue, symbol_type)
        myCurve.Line.Width = curve_width
        myCurve.Symbol.Size = symbol_size
        myCurve.Symbol.Fill = New ZedGraph.Fill(Color.White)

        Return myCurve
    End Function

#End Region
End Class
