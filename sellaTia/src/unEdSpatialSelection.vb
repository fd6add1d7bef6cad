' Marks features of a target table as selected according to how they lie relative to features of a
' source table, for four relations: intersection, nearness within a distance, containment and
' within. Each public SpatialSelection_ function first checks that both table names are keys of
' the shared objTables dictionary. It then picks a private routine by the FeatureType pair of
' source and target tables. That routine walks every source feature, or only those with Selected
' set, against every target feature, and calls a same-named overload that tests one pair through
' their GraphicObject.Vertexes. Each matching target gets Selected = True and nothing is ever
' deselected, so results add to any selection already present. The Boolean returned is True when
' at least one pair matched.
Option Explicit On

Imports sellaTia.TypeLib

''' <summary>
''' The module keeps no mutable state of its own. All input and output pass through objTables and
''' the Selected flag of each IFeature, so the same target can be reached through several source
''' features and is simply set again each time.
''' </summary>
Module unEdSpatialSelection

    ''' <summary>
    ''' Match tolerance, in the units of the vertex coordinates, for the intersection, contains and
    ''' within tests that ask whether a point lies on another feature. A returned distance strictly
    ''' below it counts as touching: a distance of 0.0005 matches, while 0.002 does not. The
    ''' IsWithinDistance tests ignore it and compare against the caller's distance with &lt;=
    ''' instead.
    ''' </summary>
    Private Const eps As Double = 0.001


#Region "SpatialSelection:Intersection Selection"
    'intersection:
    Public Function SpatialSelection_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        ' Stays False unless a pair routine reports a match. An unknown table name, a FeatureType
        ' outside the three handled ones, or an exception all leave it False.
        Dim bResult As Boolean = False
        Try
            ' Both names must be keys of objTables; otherwise no lookup happens and the function
            ' returns False without logging anything. The outer Select is on the source type and
            ' the inner one on the target type, which gives nine routines for this relation.
            If objTables.ContainsKey(source_table) AndAlso objTables.ContainsKey(target_table) Then
                ' The FeatureType is read from the table, not from its features, so every feature
                ' of a table goes through the routine for that table's type. A point-type table is
                ' always tested by the first vertex of each feature.
                Select Case objTables(source_table).FeatureType
                    Case enumFeatureType.Point
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Point_Point_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                bResult = Point_Edge_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Region
                                bResult = Point_Region_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case enumFeatureType.Edge
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Edge_Point_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                bResult = Edge_Edge_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Region
                                bResult = Edge_Region_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case enumFeatureType.Region
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Region_Point_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                bResult = Region_Edge_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Region
                                bResult = Region_Region_Intersection(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case Else
                        'the source_table feature is not loaded..
                End Select
            End If
        Catch ex As System.Exception
            ' Logs under the module and function name and swallows the exception. Whatever
            ' Selected flags the called routine had already set remain set.
            GlobalWriteError("unEdSpatialSelection:SpatialSelection_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

#Region "Intersection: Point_??? :"
    ''' <summary>
    ''' Table-level pass for point sources against point targets: a target is selected when any
    ''' chosen source point lies within eps of it. The work is a full nested loop, so the number of
    ''' pair tests is chosen sources × targets; for 3 selected sources and 1000 targets that is 3000
    ''' calls. No loop stops early after a match.
    ''' </summary>
    Private Function Point_Point_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                ' A deferred LINQ query over the source table's Features, filtered on Selected. It
                ' is not materialised, so Count and each indexed lookup below walk the filtered
                ' sequence again.
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                ' With no selected source feature, nothing is tested and the result stays False,
                ' however many target features exist.
                If ienumSelectedFeatures.Count > 0 Then
                    ' The upper bound is fixed when the loop starts, while each indexed lookup
                    ' sees the Selected flags as they are at that moment.
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            ' ienumSelectedFeatures(nTbl1) looks up the nth element of the
                            ' filtered sequence, while j addresses the target Features list
                            ' directly by position.
                            If Point_Point_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                ' Only ever sets the flag. A target that was selected before this
                                ' call stays selected whether or not it matches here.
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                ' Without only_selected_source, every source feature takes part, whether selected
                ' or not.
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Point_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            ' Reached only by failures outside the pair test, because that test catches its own.
            ' It ends the remaining loops, but targets already marked keep their flag.
            GlobalWriteError("unEdSpatialSelection:Point_Point_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Compares only Vertexes(0) of each feature, so a point feature is taken to be its first
    ''' vertex. An empty vertex list or a missing GraphicObject raises inside the Try, is logged,
    ''' and the pair counts as no match, so the caller's loops go on with the next pair.
    ''' </summary>
    Private Function Point_Point_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            ' Strict < means that a returned distance of exactly 0.001 does not match.
            If PointToPointDistance(source_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(0), False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against edge targets: an edge is selected when some
    ''' chosen source point lies on it within eps. The pair helper receives source then target, and
    ''' swaps them into polyline-then-point order for the distance call.
    ''' </summary>
    Private Function Point_Edge_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Edge_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                ' An edge is marked at its first matching source point and again
                                ' at any later one; the repeated assignment changes nothing
                                ' further.
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Edge_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Point_Edge_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            ' nearest_point is handed to PointToPolylineDistance but not read afterwards; only the
            ' returned distance decides the match.
            Dim nearest_point As New unEdPoint
            ' The target's whole vertex list is the polyline and the source's first vertex is the
            ' point. A returned distance of 0.0004 selects the edge, while 0.001 or more does not.
            If PointToPolylineDistance(target_feature.GraphicObject.Vertexes, source_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against region targets. A region is selected when a
    ''' chosen source point lies on its outline within eps; the pair helper shows what counts as on
    ''' the outline.
    ''' </summary>
    Private Function Point_Region_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Region_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Region_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Region_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Point_Region_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try

            ' Only the distance to the outline is tested, so a point well inside the region does
            ' not select it. SpatialSelection_Contains is the relation that tests the interior of
            ' a region for a point source.
            Dim nearest_point As New unEdPoint
            Dim vertexes2 As List(Of unEdPoint)
            ' An outline whose first and last vertex compare Equal is used as stored. Otherwise, a
            ' list from GetHardCopyOfListOfVertexes gets an extra vertex at the first vertex's X
            ' and Y, with Z set to 0, so the side from the last vertex back to the first is
            ' measured too. Example: a square (0,0),(10,0),(10,10),(0,10) becomes five vertices
            ' ending at (0,0,0), and a point at (0,5) lies on that added side.
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                ' The extra vertex goes into the list returned by GetHardCopyOfListOfVertexes, not
                ' into target_feature's own Vertexes.
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If
            ' The closed outline is now the polyline. With the square above, a point at (0,5.0005)
            ' returns about 0.0005 from the added side and matches, and a point at (5,5) in the
            ' middle does not.
            If PointToPolylineDistance(vertexes2, source_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Region_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "Intersection: Edge_??? :"
    ''' <summary>
    ''' Mirror of the point-edge pass: the sources are edges here, and a point target is selected
    ''' when it lies on any chosen source edge within eps.
    ''' </summary>
    Private Function Edge_Point_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Point_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Point_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Point_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            ' The source's vertex list is the polyline and the target's first vertex is the point,
            ' the reverse of Point_Edge_Intersection. The edge is used open, with no closing step.
            If PointToPolylineDistance(source_feature.GraphicObject.Vertexes, target_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for edge sources against edge targets. A target edge is selected when
    ''' IntersectionOfTwoPolylines reports at least one shared point with a chosen source edge.
    ''' </summary>
    Private Function Edge_Edge_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Edge_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Edge_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Edge_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Edge_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            ' points and indexes are fresh for each pair and filled by IntersectionOfTwoPolylines.
            ' Only whether points is empty is read.
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            IntersectionOfTwoPolylines(source_feature.GraphicObject.Vertexes, target_feature.GraphicObject.Vertexes, points, indexes)
            ' One intersection point is enough. No eps tolerance applies here, so the result rests
            ' entirely on what IntersectionOfTwoPolylines reports as shared.
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Edge_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for edge sources against region targets. A region is selected when the
    ''' closed region outline and a chosen source edge share a point.
    ''' </summary>
    Private Function Edge_Region_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Region_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Region_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Region_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim vertexes2 As List(Of unEdPoint)
            ' Only the target region is closed; the source edge is passed open, so its two ends
            ' are not joined.
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' No point-in-polygon test is made here, so only points shared between the edge and
            ' the region's outline can select the region.
            IntersectionOfTwoPolylines(source_feature.GraphicObject.Vertexes, vertexes2, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "Intersection: Region_??? :"
    ''' <summary>
    ''' Table-level pass for region sources against point targets. A point is selected when it lies
    ''' on a chosen region's closed outline within eps.
    ''' </summary>
    Private Function Region_Point_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Point_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Point_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Point_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            Dim vertexes1 As List(Of unEdPoint)
            ' The source outline is closed as needed, so its closing side is measured too. A point
            ' inside the region away from the outline does not match.
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            ' The test is that of Point_Region_Intersection with the roles swapped: the source
            ' region's closed outline is the polyline, and the target's first vertex is the point.
            If PointToPolylineDistance(vertexes1, target_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for region sources against edge targets. An edge is selected when it shares
    ''' a point with the closed outline of a chosen source region.
    ''' </summary>
    Private Function Region_Edge_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Edge_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Edge_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Edge_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            Dim vertexes1 As List(Of unEdPoint)
            ' The target edge is passed as stored. The source region is closed as needed, so its
            ' closing side takes part in the crossing test.
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            ' The region comes first in the argument order, unlike in Edge_Region_Intersection;
            ' the returned points are only counted.
            IntersectionOfTwoPolylines(vertexes1, target_feature.GraphicObject.Vertexes, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass where both sides are regions. A target region is selected when its outline
    ''' and a chosen source outline share a point.
    ''' </summary>
    Private Function Region_Region_Intersection(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Region_Intersection(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Region_Intersection(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_Intersection", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Region_Intersection(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim vertexes1 As List(Of unEdPoint)
            ' Each outline is closed on its own, and only when its ends differ, so a closed source
            ' and an open target are treated differently within the same call.
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' Only shared outline points count. As in the other intersection helpers, no
            ' containment test is made; the Contains and IsWithin relations are the ones that
            ' compare interiors of two regions.
            IntersectionOfTwoPolylines(vertexes1, vertexes2, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_Intersection", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#End Region

#Region "SpatialSelection:IsWithinDistance Selection"
    'distance:
    Public Function SpatialSelection_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        ' Same dispatch as SpatialSelection_Intersection, with distance carried through unchanged
        ' to each of the nine routines. distance is in the units of the vertex coordinates, and
        ' eps plays no part in this relation.
        Dim bResult As Boolean = False
        Try
            ' An unknown table name returns False with nothing logged, as in the other three entry
            ' points.
            If objTables.ContainsKey(source_table) AndAlso objTables.ContainsKey(target_table) Then
                Select Case objTables(source_table).FeatureType
                    Case enumFeatureType.Point
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Point_Point_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Edge
                                bResult = Point_Edge_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Region
                                bResult = Point_Region_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    Case enumFeatureType.Edge
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Edge_Point_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Edge
                                bResult = Edge_Edge_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Region
                                bResult = Edge_Region_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    Case enumFeatureType.Region
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Region_Point_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Edge
                                bResult = Region_Edge_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case enumFeatureType.Region
                                bResult = Region_Region_IsWithinDistance(source_table, target_table, only_selected_source, distance, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case Else
                        'the source_table feature is not loaded..
                End Select
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:SpatialSelection_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

#Region "IsWithinDistance: Point_??? :"
    ''' <summary>
    ''' Table-level pass for point sources against point targets. A target point is selected when a
    ''' chosen source point is at most distance away from it.
    ''' </summary>
    Private Function Point_Point_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Point_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Point_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Point_Point_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try

            ' Inclusive <=: with distance 5, a returned distance of exactly 5 matches, and with
            ' distance 0 only a returned 0 does.
            If PointToPointDistance(source_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(0), False) <= distance Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against edge targets. An edge is selected when a chosen
    ''' source point is no farther than distance from it.
    ''' </summary>
    Private Function Point_Edge_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Edge_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Edge_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Point_Edge_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            ' No buffer is built for this pair. The point's distance to the open target polyline
            ' is compared directly with distance.
            If PointToPolylineDistance(target_feature.GraphicObject.Vertexes, source_feature.GraphicObject.Vertexes(0), nearest_point, False) <= distance Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against region targets. A region is selected when a
    ''' chosen source point is inside it or within distance of its outline.
    ''' </summary>
    Private Function Point_Region_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Region_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Region_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Point_Region_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            ' The region outline is closed first by the same first-equals-last rule as the
            ' intersection helpers, so both tests below see the closing side.
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' A point inside the target region matches at any distance, even 0, because the
            ' interior test runs before the outline distance is measured.
            If PointInPolygon(vertexes2, source_feature.GraphicObject.Vertexes(0)) Then
                Return True
            End If

            Dim nearest_point As New unEdPoint
            ' Reached only when PointInPolygon says no. Example: square (0,0)-(10,10) and point
            ' (12,5): if the returned outline distance is 2, distance 3 selects the region and
            ' distance 1 does not.
            If PointToPolylineDistance(vertexes2, source_feature.GraphicObject.Vertexes(0), nearest_point, False) <= distance Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Region_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "IsWithinDistance: Edge_??? :"
    ''' <summary>
    ''' Table-level pass for edge sources against point targets. A point is selected when it lies no
    ''' farther than distance from a chosen source edge.
    ''' </summary>
    Private Function Edge_Point_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Point_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Point_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Point_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            ' The target point is measured against the source edge as an open polyline. No buffer
            ' is built, unlike the other pairs whose source is an edge or a region.
            If PointToPolylineDistance(source_feature.GraphicObject.Vertexes, target_feature.GraphicObject.Vertexes(0), nearest_point, False) <= distance Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for edge sources against edge targets. A buffer is built around each chosen
    ''' source edge, and a target edge is selected when it lies inside that buffer or shares a point
    ''' with its outline. A buffer is built once per pair, so its cost repeats for every target.
    ''' </summary>
    Private Function Edge_Edge_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Edge_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Edge_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Edge_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            'lets just use buffer approach here
            'source buffer:
            Dim source_buffer As List(Of unEdPoint) = unEdClipperLib.PerformBufferingOfPolygon(source_feature.GraphicObject.Vertexes, distance)
            ' The returned buffer is closed in place if its ends differ, adding a vertex at the
            ' first X and Y with Z 0. An empty returned list throws at the index here, and the
            ' pair counts as no match.
            If Not Equals(source_buffer(0), source_buffer(source_buffer.Count - 1)) Then
                source_buffer.Add(New unEdPoint(source_buffer(0).X, source_buffer(0).Y, 0))
            End If

            ' First case: PolygonContainsPolyline reports the target edge inside the buffer
            ' outline.
            If PolygonContainsPolyline(source_buffer, target_feature.GraphicObject.Vertexes) Then
                Return True
            End If

            'target is intersecting Buffer
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' Second case: the target edge shares a point with the buffer outline, so part of it
            ' reaches within the buffered band. A target meeting neither case is not selected.
            IntersectionOfTwoPolylines(source_buffer, target_feature.GraphicObject.Vertexes, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for edge sources against region targets. A region is selected when it lies
    ''' in the buffer of a chosen source edge or its outline meets that buffer.
    ''' </summary>
    Private Function Edge_Region_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Region_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Region_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Region_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            'lets just use buffer approach here
            'source buffer: (if region) 
            Dim source_buffer As List(Of unEdPoint) = unEdClipperLib.PerformBufferingOfPolygon(source_feature.GraphicObject.Vertexes, distance)
            ' The buffer is closed in place by the same rule used for the other buffered pairs.
            If Not Equals(source_buffer(0), source_buffer(source_buffer.Count - 1)) Then
                source_buffer.Add(New unEdPoint(source_buffer(0).X, source_buffer(0).Y, 0))
            End If

            ' vertexes2, the closed target outline, feeds only the crossing test further down. The
            ' containment test on the next step receives the target's stored vertex list.
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' A region inside the buffer is selected at once, and the crossing test is skipped.
            If PolygonContainsPolyline(source_buffer, target_feature.GraphicObject.Vertexes) Then
                Return True
            End If
            'target is intersecting Buffer
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' Otherwise, any point shared between the buffer outline and the closed region outline
            ' selects the region.
            IntersectionOfTwoPolylines(source_buffer, vertexes2, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "IsWithinDistance: Region_??? :"
    ''' <summary>
    ''' Table-level pass for region sources against point targets. A point is selected when it falls
    ''' inside the buffer of a chosen source region.
    ''' </summary>
    Private Function Region_Point_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Point_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Point_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Point_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            'lets just use buffer approach here
            'source buffer: (if region) 
            Dim source_buffer As List(Of unEdPoint) = unEdClipperLib.PerformBufferingOfPolygon(source_feature.GraphicObject.Vertexes, distance)
            ' The buffer is closed in place if the buffering call returned it open, so
            ' PointInPolygon sees a complete ring.
            If Not Equals(source_buffer(0), source_buffer(source_buffer.Count - 1)) Then
                source_buffer.Add(New unEdPoint(source_buffer(0).X, source_buffer(0).Y, 0))
            End If

            ' Only PointInPolygon decides; a single point needs no crossing test. Points inside
            ' the source region itself also lie inside its buffer here, so they are selected.
            If PointInPolygon(source_buffer, target_feature.GraphicObject.Vertexes(0)) Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for region sources against edge targets. An edge is selected when it lies
    ''' inside a chosen region's buffer or meets the buffer outline.
    ''' </summary>
    Private Function Region_Edge_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Edge_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Edge_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Edge_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            'lets just use buffer approach here
            'source buffer: (if region) 
            Dim source_buffer As List(Of unEdPoint) = unEdClipperLib.PerformBufferingOfPolygon(source_feature.GraphicObject.Vertexes, distance)
            ' The buffer is closed in place when its first and last vertex differ.
            If Not Equals(source_buffer(0), source_buffer(source_buffer.Count - 1)) Then
                source_buffer.Add(New unEdPoint(source_buffer(0).X, source_buffer(0).Y, 0))
            End If

            ' An edge inside the buffer matches whether it sits inside the region itself or in the
            ' band around it.
            If PolygonContainsPolyline(source_buffer, target_feature.GraphicObject.Vertexes) Then
                Return True
            End If
            'target is intersecting Buffer
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' The target edge is passed open, so only its own segments are checked against the
            ' buffer outline.
            IntersectionOfTwoPolylines(source_buffer, target_feature.GraphicObject.Vertexes, points, indexes)
            If points.Count > 0 Then
                Return True
            End If

        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass where both sides are regions. A target region is selected when it lies
    ''' inside the buffer of a chosen source region or its closed outline meets that buffer.
    ''' </summary>
    Private Function Region_Region_IsWithinDistance(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, ByVal distance As Double, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Region_IsWithinDistance(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j), distance) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Region_IsWithinDistance(objTables(source_table).Features(i), objTables(target_table).Features(j), distance) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_IsWithinDistance", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Region_IsWithinDistance(ByVal source_feature As IFeature, ByVal target_feature As IFeature, ByVal distance As Double) As Boolean
        Try
            'lets just use buffer approach here
            'source buffer: (if region) 
            Dim source_buffer As List(Of unEdPoint) = unEdClipperLib.PerformBufferingOfPolygon(source_feature.GraphicObject.Vertexes, distance)
            If Not Equals(source_buffer(0), source_buffer(source_buffer.Count - 1)) Then
                source_buffer.Add(New unEdPoint(source_buffer(0).X, source_buffer(0).Y, 0))
            End If

            ' The closed target outline vertexes2 is used by both the containment and the crossing
            ' test below.
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' A target region entirely inside the buffered source matches here; one that only
            ' overlaps the buffer is picked up by the crossing test that follows.
            If PolygonContainsPolyline(source_buffer, vertexes2) Then 'both minimum.
                Return True
            End If

            'target is intersecting Buffer
            Dim points As New List(Of unEdPoint)
            Dim indexes As New List(Of Int32)
            ' Any shared point between the buffer outline and the target outline selects the
            ' target.
            IntersectionOfTwoPolylines(source_buffer, vertexes2, points, indexes)
            If points.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_IsWithinDistance", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#End Region

#Region "SpatialSelection:Contains Selection"
    'contains:
    Public Function SpatialSelection_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        ' Contains selects a target when the target holds a chosen source feature: a source point
        ' at or inside it, or a source edge or region inside it. Only five type pairs have
        ' routines. An Edge source against Point or Edge targets, and a Region source against
        ' Point or Edge targets, leave the result False without any loop.
        Dim bResult As Boolean = False
        Try
            ' As in the other entry points, both names must be keys of objTables before any
            ' FeatureType is read.
            If objTables.ContainsKey(source_table) AndAlso objTables.ContainsKey(target_table) Then
                Select Case objTables(source_table).FeatureType
                    Case enumFeatureType.Point
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Point_Point_Contains(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                bResult = Point_Edge_Contains(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Region
                                bResult = Point_Region_Contains(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    ' For an Edge source, only a Region target has a routine.
                    Case enumFeatureType.Edge
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                'do nothing here
                            Case enumFeatureType.Edge
                                'do nothing here
                            Case enumFeatureType.Region
                                bResult = Edge_Region_Contains(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    ' For a Region source, likewise only a Region target has a routine.
                    Case enumFeatureType.Region
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                'do nothing here
                            Case enumFeatureType.Edge
                                'do nothing here
                            Case enumFeatureType.Region
                                bResult = Region_Region_Contains(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case Else
                        'the source_table feature is not loaded..
                End Select
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:SpatialSelection_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

#Region "Contains: Point_??? :"
    ''' <summary>
    ''' Table-level pass for point sources against point targets under Contains. A target point is
    ''' selected when it coincides with a chosen source point within eps.
    ''' </summary>
    Private Function Point_Point_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Point_Contains(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Point_Contains(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' For two points, containment is coincidence, so this is the same eps test as
    ''' Point_Point_Intersection.
    ''' </summary>
    Private Function Point_Point_Contains(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            If PointToPointDistance(source_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(0), False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_Contains", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against edge targets under Contains. An edge is selected
    ''' when a chosen source point lies on it within eps.
    ''' </summary>
    Private Function Point_Edge_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Edge_Contains(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Edge_Contains(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The test is identical to Point_Edge_Intersection: a point on an edge within eps is taken as
    ''' held by that edge.
    ''' </summary>
    Private Function Point_Edge_Contains(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            If PointToPolylineDistance(target_feature.GraphicObject.Vertexes, source_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Edge_Contains", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for point sources against region targets under Contains. A region is
    ''' selected when a chosen source point falls inside it.
    ''' </summary>
    Private Function Point_Region_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Region_Contains(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Region_Contains(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Region_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Unlike Point_Region_Intersection, this tests the interior through PointInPolygon, so a point
    ''' deep inside selects the region. The target's vertex list is passed as stored, without the
    ''' closing step used in the region helpers that measure outlines.
    ''' </summary>
    Private Function Point_Region_Contains(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            If PointInPolygon(target_feature.GraphicObject.Vertexes, source_feature.GraphicObject.Vertexes(0)) Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Region_Contains", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "Contains: Edge_??? :"
    ''' <summary>
    ''' Table-level pass for edge sources against region targets under Contains. A region is
    ''' selected when it holds a chosen source edge.
    ''' </summary>
    Private Function Edge_Region_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Region_Contains(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Region_Contains(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Edge_Region_Contains(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            ' The target region is closed by the first-equals-last rule before the containment
            ' test.
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' The closed target outline is the container, and the source's open edge is the
            ' polyline tested against it.
            If PolygonContainsPolyline(vertexes2, source_feature.GraphicObject.Vertexes) Then
                Return True
            End If

        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Region_Contains", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#Region "Contains: Region_??? :"
    ''' <summary>
    ''' Table-level pass where both sides are regions under Contains. A target region is selected
    ''' when it holds a chosen source region.
    ''' </summary>
    Private Function Region_Region_Contains(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Region_Contains(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Region_Contains(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_Contains", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Region_Contains(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            ' Both outlines are closed independently, so either may be stored open or closed.
            Dim vertexes1 As List(Of unEdPoint)
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' The container comes first: vertexes2 (target) holds vertexes1 (source).
            ' Region_Region_IsWithin calls the same function with the order swapped, and that swap
            ' is the only difference between the two.
            If PolygonContainsPolyline(vertexes2, vertexes1) Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_Contains", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#End Region

#Region "SpatialSelection:IsWithin Selection"
    'within:
    Public Function SpatialSelection_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        ' IsWithin selects a target that lies in or on a chosen source feature, the converse of
        ' Contains. Routines exist for Point to Point, Edge to Point, and Region to Point, Edge
        ' and Region. Every other pair leaves the result False.
        Dim bResult As Boolean = False
        Try
            If objTables.ContainsKey(source_table) AndAlso objTables.ContainsKey(target_table) Then
                Select Case objTables(source_table).FeatureType
                    ' For a Point source, only a Point target has a routine.
                    Case enumFeatureType.Point
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Point_Point_IsWithin(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                'do nothing here
                            Case enumFeatureType.Region
                                'do nothing here
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    ' For an Edge source, only a Point target has a routine.
                    Case enumFeatureType.Edge
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Edge_Point_IsWithin(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                'do nothing here
                            Case enumFeatureType.Region
                                'do nothing here
                            Case Else
                                'the target_table feature is not loaded...
                        End Select
                    ' A Region source is the only case with a routine for all three target types.
                    Case enumFeatureType.Region
                        Select Case objTables(target_table).FeatureType
                            Case enumFeatureType.Point
                                bResult = Region_Point_IsWithin(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Edge
                                bResult = Region_Edge_IsWithin(source_table, target_table, only_selected_source, select_target)
                            Case enumFeatureType.Region
                                bResult = Region_Region_IsWithin(source_table, target_table, only_selected_source, select_target)
                            Case Else
                                'the target_table feature is not loaded..
                        End Select
                    Case Else
                        'the source_table feature is not loaded..
                End Select
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:SpatialSelection_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

#Region "IsWithin: Point_??? :"
    ''' <summary>
    ''' Table-level pass for point sources against point targets under IsWithin. A target point is
    ''' selected when it coincides with a chosen source point within eps.
    ''' </summary>
    Private Function Point_Point_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Point_Point_IsWithin(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Point_Point_IsWithin(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' This is the same eps coincidence test as the intersection and contains point pairs, so for
    ''' two point tables all three relations select the same targets.
    ''' </summary>
    Private Function Point_Point_IsWithin(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            If PointToPointDistance(source_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(0), False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Point_Point_IsWithin", ex, "", "unEd")
        End Try
        Return False
    End Function

#End Region

#Region "IsWithin: Edge_??? :"
    ''' <summary>
    ''' Table-level pass for edge sources against point targets under IsWithin. A point is selected
    ''' when it lies on a chosen source edge within eps.
    ''' </summary>
    Private Function Edge_Point_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Edge_Point_IsWithin(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Edge_Point_IsWithin(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The test is the same as Edge_Point_Intersection: the target point must lie on the open
    ''' source edge within eps.
    ''' </summary>
    Private Function Edge_Point_IsWithin(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim nearest_point As New unEdPoint
            If PointToPolylineDistance(source_feature.GraphicObject.Vertexes, target_feature.GraphicObject.Vertexes(0), nearest_point, False) < eps Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Edge_Point_IsWithin", ex, "", "unEd")
        End Try
        Return False
    End Function

#End Region

#Region "IsWithin: Region_??? :"
    ''' <summary>
    ''' Table-level pass for region sources against point targets under IsWithin. A point is
    ''' selected when it falls inside a chosen source region.
    ''' </summary>
    Private Function Region_Point_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Point_IsWithin(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Point_IsWithin(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Interior test with the source region as the polygon, passed as stored, and the target's
    ''' first vertex as the point. It is the converse of Point_Region_Contains.
    ''' </summary>
    Private Function Region_Point_IsWithin(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            If PointInPolygon(source_feature.GraphicObject.Vertexes, target_feature.GraphicObject.Vertexes(0)) Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Point_IsWithin", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass for region sources against edge targets under IsWithin. An edge is selected
    ''' when it lies inside a chosen source region.
    ''' </summary>
    Private Function Region_Edge_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Edge_IsWithin(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Edge_IsWithin(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Edge_IsWithin(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim vertexes1 As List(Of unEdPoint)
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            ' The closed source region is the container, and the target edge is tested open
            ' against it.
            If PolygonContainsPolyline(vertexes1, target_feature.GraphicObject.Vertexes) Then
                Return True
            End If

        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Edge_IsWithin", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table-level pass where both sides are regions under IsWithin. A target region is selected
    ''' when it lies inside a chosen source region.
    ''' </summary>
    Private Function Region_Region_IsWithin(ByVal source_table As String, ByVal target_table As String, ByVal only_selected_source As Boolean, Optional ByVal select_target As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            If only_selected_source Then
                Dim ienumSelectedFeatures = (From f As IFeature In objTables(source_table).Features Where f.Selected Select f)
                If ienumSelectedFeatures.Count > 0 Then
                    For nTbl1 = 0 To ienumSelectedFeatures.Count - 1
                        For j = 0 To objTables(target_table).Features.Count - 1
                            If Region_Region_IsWithin(ienumSelectedFeatures(nTbl1), objTables(target_table).Features(j)) Then
                                objTables(target_table).Features(j).Selected = True
                                bResult = True
                            End If
                        Next
                    Next
                End If
            Else
                For i = 0 To objTables(source_table).Features.Count - 1
                    For j = 0 To objTables(target_table).Features.Count - 1
                        If Region_Region_IsWithin(objTables(source_table).Features(i), objTables(target_table).Features(j)) Then
                            objTables(target_table).Features(j).Selected = True
                            bResult = True
                        End If
                    Next
                Next
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_IsWithin", ex, "", "unEd")
        End Try
        Return bResult
    End Function

    Private Function Region_Region_IsWithin(ByVal source_feature As IFeature, ByVal target_feature As IFeature) As Boolean
        Try
            Dim vertexes1 As List(Of unEdPoint)
            If Equals(source_feature.GraphicObject.Vertexes(0), source_feature.GraphicObject.Vertexes(source_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes1 = source_feature.GraphicObject.Vertexes
            Else
                vertexes1 = GetHardCopyOfListOfVertexes(source_feature.GraphicObject.Vertexes)
                vertexes1.Add(New unEdPoint(vertexes1(0).X, vertexes1(0).Y, 0))
            End If
            Dim vertexes2 As List(Of unEdPoint)
            If Equals(target_feature.GraphicObject.Vertexes(0), target_feature.GraphicObject.Vertexes(target_feature.GraphicObject.Vertexes.Count - 1)) Then 'je region
                vertexes2 = target_feature.GraphicObject.Vertexes
            Else
                vertexes2 = GetHardCopyOfListOfVertexes(target_feature.GraphicObject.Vertexes)
                vertexes2.Add(New unEdPoint(vertexes2(0).X, vertexes2(0).Y, 0))
            End If

            ' The container comes first: vertexes1 (source) holds vertexes2 (target), the order
            ' opposite to Region_Region_Contains.
            If PolygonContainsPolyline(vertexes1, vertexes2) Then
                Return True
            End If
        Catch ex As System.Exception
            GlobalWriteError("unEdSpatialSelection:Region_Region_IsWithin", ex, "", "unEd")
        End Try
        Return False
    End Function
#End Region

#End Region

End Module
