''' <summary>
''' GraphicObject class, to hold the bare shape of a geographic element
''' </summary>
''' <remarks>
''' Class is Serializable
''' </remarks>
<Serializable()> _
Friend Class clsGraphicObject
    Implements TypeLib.IGraphicObject

    '--- class members ---
    Private _mType As TypeLib.enumGraphicObjectType = TypeLib.enumGraphicObjectType.None
    ''' <summary>
    ''' The vertex list is always non-null after construction. The Vertexes getter hands out this
    ''' live list, so edits made through it skip the orientation fix, the duplicate-point cleanup
    ''' and the extends refresh.
    ''' </summary>
    Private _mVertexes As List(Of TypeLib.unEdPoint) = New List(Of TypeLib.unEdPoint)
    ''' <summary>
    ''' Bounding extents of the vertices and, after ExtendsRefresh, of all parts. Each mutator here
    ''' either enlarges or rebuilds it so it keeps matching the geometry.
    ''' </summary>
    Private _mExtends As clsExtends = New clsExtends
    ''' <summary>
    ''' Stays Nothing until PartAdd or Copy creates it. NumberOfParts and Part treat Nothing as zero
    ''' parts.
    ''' </summary>
    Private _mParts As List(Of TypeLib.IGraphicObject) = Nothing

    ''' <summary>
    ''' Leaves the type as None with an empty vertex list. Copy uses this to create blank children
    ''' before setting their type and contents.
    ''' </summary>
    Public Sub New()

        '--- nothing to be done ---

    End Sub


    ''' <summary>
    ''' Maps a feature type to a graphic type and seeds template vertices. A feature type that
    ''' matches no case leaves the object as None with no vertices.
    ''' </summary>
    Public Sub New(ByVal feature_type As TypeLib.enumFeatureType)

        Call Me.New()

        '--- create initial graphic object for easy modification ---
        Select Case feature_type
            Case TypeLib.enumFeatureType.enumText
                _mType = TypeLib.enumGraphicObjectType.enumText

                '--- create initial unit vector ---
                _mVertexes.Add(New TypeLib.unEdPoint(0, 0, 0))
            ' Unlike the graphic-type constructor's Point case, a Point feature gets no seed
            ' vertex here.
            Case TypeLib.enumFeatureType.Point
                _mType = TypeLib.enumGraphicObjectType.Point
            Case TypeLib.enumFeatureType.Edge
                _mType = TypeLib.enumGraphicObjectType.UsekObjekt

                '--- create initial unit line ---
                _mVertexes.Add(New TypeLib.unEdPoint(0, 0, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(0, 1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(1, 1, 0))
            Case TypeLib.enumFeatureType.Region
                _mType = TypeLib.enumGraphicObjectType.enumPolygon

                '--- create initial unit triangle ---
                _mVertexes.Add(New TypeLib.unEdPoint(1, 1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(-1, -1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(1, -1, 0))
        End Select

    End Sub

    Public Sub New(ByVal feature_type As TypeLib.enumFeatureType, ByVal point_array() As TypeLib.unEdPoint)

        Call Me.New(feature_type)
        ' The supplied points replace the template vertices. The type chosen by the feature-type
        ' constructor still decides which cleanup steps below apply.
        _mVertexes = point_array.ToList

        ' Orientation is fixed before near-duplicate points are removed, and the extents are built
        ' last, so they reflect the final vertex list.
        Call MakeSurePolygonIsClockWise()
        Call MakeSureNeighbouringPointsNotEqual()
        _mExtends = New clsExtends(_mVertexes)

    End Sub

    Public Sub New(ByVal feature_type As TypeLib.enumFeatureType, ByVal point_list As List(Of TypeLib.unEdPoint))

        Call Me.New(feature_type, point_list.ToArray)

    End Sub

    ''' <summary>
    ''' Seeds template vertices by graphic type. Any type without a case here, apart from None,
    ''' starts with an empty vertex list.
    ''' </summary>
    Public Sub New(ByVal graphic_object_type As TypeLib.enumGraphicObjectType)

        Call Me.New()
        _mType = graphic_object_type

        Select Case graphic_object_type
            Case TypeLib.enumGraphicObjectType.None
                '--- nothing to be prepared ---
            Case TypeLib.enumGraphicObjectType.Point,
                 TypeLib.enumGraphicObjectType.enumText

                '--- create initial unit vector ---
                _mVertexes.Add(New TypeLib.unEdPoint(0, 0, 0))

            Case TypeLib.enumGraphicObjectType.UsekObjekt,
                 TypeLib.enumGraphicObjectType.LINESTRING3D

                '--- create initial unit line ---
                _mVertexes.Add(New TypeLib.unEdPoint(0, 0, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(0, 1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(1, 1, 0))

            Case TypeLib.enumGraphicObjectType.enumPolygon

                '--- create initial unit triangle ---
                _mVertexes.Add(New TypeLib.unEdPoint(1, 1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(-1, -1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(1, -1, 0))

            ' An ellipse is stored as just two points, the default being the opposite corners
            ' (1,1) and (-1,-1).
            Case TypeLib.enumGraphicObjectType.ELLIPSE

                '--- create initial ellipse/circle unit  ---
                _mVertexes.Add(New TypeLib.unEdPoint(1, 1, 0))
                _mVertexes.Add(New TypeLib.unEdPoint(-1, -1, 0))

        End Select

    End Sub

    Public Sub New(ByVal graphic_object_type As TypeLib.enumGraphicObjectType, ByVal point_array() As TypeLib.unEdPoint)

        Call Me.New(graphic_object_type)
        _mVertexes = point_array.ToList

        '--- if graphic object is LobEllipse/LobCircle then there are only 2 unit points ---
        '--- and default unit ellipse/circle is a perfect ellipse/circle ---
        '--- it requires that only the first 2 points are regarded ---
        If graphic_object_type = TypeLib.enumGraphicObjectType.ELLIPSE Then
            ' Only the first two points define an ellipse. For 5 input points the loop removes
            ' indices 4, 3 and 2, working downward so the remaining indices stay valid.
            If _mVertexes.Count > 2 Then

                For i As Integer = _mVertexes.Count - 1 To 2 Step -1
                    _mVertexes.RemoveAt(i)
                Next

            End If
        End If

        ' Both cleanup routines act only on line and polygon types, so an ellipse's two points
        ' pass through unchanged.
        Call MakeSurePolygonIsClockWise()
        Call MakeSureNeighbouringPointsNotEqual()
        _mExtends = New clsExtends(_mVertexes)

    End Sub

    Public Sub New(ByVal graphic_object_type As TypeLib.enumGraphicObjectType, ByVal point_list As List(Of TypeLib.unEdPoint))

        Call Me.New(graphic_object_type, point_list.ToArray)


    End Sub

    ''' <summary>
    ''' Copy replaces the vertices, extents and parts with independent copies from obj, but it never
    ''' changes this object's own type. A Nothing argument leaves the object untouched.
    ''' </summary>
    Public Sub Copy(ByVal obj As TypeLib.IGraphicObject) Implements TypeLib.IGraphicObject.Copy

        If obj Is Nothing = False Then
            Dim this_obj As TypeLib.IGraphicObject = obj

            '--- reset all ---
            _mVertexes.Clear()

            ' The hard copy keeps later edits to the source object's vertices from showing up
            ' here.
            _mVertexes = GetHardCopyOfListOfVertexes(this_obj.Vertexes)
            If _mExtends Is Nothing Then _mExtends = New clsExtends
            ' Extents are copied from the source rather than recomputed from the copied vertices.
            _mExtends.Copy(this_obj.Extends)

            Dim numof As Integer = this_obj.NumberOfParts

            If numof > 0 Then
                ' numof becomes the last index, since the For loop bound is inclusive.
                numof -= 1

                _mParts = New List(Of TypeLib.IGraphicObject)
                For i As Integer = 0 To numof
                    If this_obj.Part(i) Is Nothing = False Then
                        Dim child_obj As New clsGraphicObject
                        ' The type is set before Copy because Copy does not transfer it. This
                        ' keeps each child's type equal to its source part's type.
                        child_obj.ChangeGraphicObjectType(this_obj.Part(i).Type)
                        ' The recursive Copy deep-copies nested parts at any depth.
                        child_obj.Copy(this_obj.Part(i))

                        ' Null source parts are skipped, so the copy can end up with fewer parts
                        ' than the source.
                        _mParts.Add(child_obj)
                    End If
                Next
            Else
                _mParts = Nothing
            End If

            this_obj = Nothing
        End If

    End Sub

    Public ReadOnly Property Type As TypeLib.enumGraphicObjectType Implements TypeLib.IGraphicObject.Type
        Get
            Return _mType
        End Get
    End Property

    Public ReadOnly Property NumberOfVertexes As Integer Implements TypeLib.IGraphicObject.NumberOfVertexes
        Get
            Return _mVertexes.Count
        End Get
    End Property

    Public Property Vertexes As List(Of TypeLib.unEdPoint) Implements TypeLib.IGraphicObject.Vertexes
        Get
            Return _mVertexes
        End Get
        Set(ByVal value As List(Of TypeLib.unEdPoint))
            ' Passing Nothing as value throws when value.Count is read. An empty list clears the
            ' vertices but leaves the extents unchanged.
            If _mVertexes Is Nothing Then _mVertexes = New List(Of TypeLib.unEdPoint)

            If value.Count > 0 Then
                _mVertexes = GetHardCopyOfListOfVertexes(value)
                Call MakeSurePolygonIsClockWise()
                Call MakeSureNeighbouringPointsNotEqual()

                '--- re-calculate extends of polygon ---
                Call ExtendsRefresh()
            Else
                _mVertexes.Clear()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes to an index outside the list are silently ignored. A valid write rebuilds the extents
    ''' but runs neither the orientation fix nor the duplicate cleanup.
    ''' </summary>
    Public Property Vertex(ByVal Index As Integer) As TypeLib.unEdPoint Implements TypeLib.IGraphicObject.Vertex
        Get
            ' Reads return Nothing for a negative index or one at or past the end, so callers get
            ' no exception for a bad index.
            If Index > -1 AndAlso _mVertexes.Count > Index Then
                Return _mVertexes(Index)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As TypeLib.unEdPoint)

            If Index > -1 AndAlso _mVertexes.Count > Index Then
                _mVertexes(Index) = value
                Call ExtendsRefresh()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Adding a point can only grow the bounds, so a cheap Enlarge is enough. The new point skips
    ''' orientation and duplicate checks.
    ''' </summary>
    Public Sub VertexAdd(ByVal value As TypeLib.unEdPoint) Implements TypeLib.IGraphicObject.VertexAdd

        _mVertexes.Add(value)
        _mExtends.Enlarge(value)

    End Sub

    Public Sub VertexRemove(ByVal index As Integer) Implements TypeLib.IGraphicObject.VertexRemove
        If index > -1 AndAlso _mVertexes.Count > index Then
            _mVertexes.RemoveAt(index)
            ' Removing a point may shrink the bounds, so the extents are fully rebuilt instead of
            ' enlarged.
            Call ExtendsRefresh()
        End If
    End Sub

    Public ReadOnly Property Extends As TypeLib.IExtends Implements TypeLib.IGraphicObject.Extends
        Get
            Return _mExtends
        End Get
    End Property

    Public Sub ExtendsRefresh() Implements TypeLib.IGraphicObject.ExtendsRefresh
        Try

            ' The extents are first reset to this object's own vertices. Each part is then
            ' refreshed recursively and merged in, so the result covers the whole part tree.
            _mExtends.Refresh(_mVertexes)

            If Me.NumberOfParts > 0 Then
                For i As Integer = 0 To _mParts.Count - 1
                    _mParts(i).ExtendsRefresh()
                    _mExtends.Enlarge(_mParts(i).Extends)
                Next
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, which can leave the extents partially updated.
            Call GlobalWriteError("GraphicObject:ExtendsRefresh", ex, "", "unEd")
        End Try
    End Sub

    Public ReadOnly Property NumberOfParts As Integer Implements TypeLib.IGraphicObject.NumberOfParts
        Get
            If _mParts Is Nothing = False Then
                Return _mParts.Count
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property Part(ByVal index As Integer) As TypeLib.IGraphicObject Implements TypeLib.IGraphicObject.Part
        Get
            If _mParts Is Nothing = False Then
                If index > -1 AndAlso _mParts.Count > index Then
                    Return _mParts(index)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As TypeLib.IGraphicObject)
            ' Out-of-range indexes, or a missing part list, are ignored. A valid assignment only
            ' enlarges the extents by the new part and does not recompute them.
            If _mParts Is Nothing = False AndAlso index > -1 AndAlso _mParts.Count > index Then
                _mParts(index) = value
                _mExtends.Enlarge(value.Extends)
            End If
        End Set
    End Property

    Public Sub PartAdd(ByVal value As TypeLib.IGraphicObject) Implements TypeLib.IGraphicObject.PartAdd
        ' The part list is created lazily on the first addition.
        If _mParts Is Nothing Then
            _mParts = New List(Of TypeLib.IGraphicObject)
        End If

        _mParts.Add(value)
        _mExtends.Enlarge(value.Extends)

    End Sub

    Public Sub PartRemove(ByVal index As Integer) Implements TypeLib.IGraphicObject.PartRemove
        If _mParts Is Nothing = False AndAlso index > -1 AndAlso _mParts.Count > index Then
            _mParts.RemoveAt(index)
            Call ExtendsRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Applies to polygons only. When AreaOfPolygon returns a positive signed area, reversing the
    ''' list flips the orientation, so polygons with zero or negative area are left as they are.
    ''' </summary>
    Private Sub MakeSurePolygonIsClockWise()
        Try

            If _mType = TypeLib.enumGraphicObjectType.enumPolygon Then
                '--- the return value of positive area means clockwise polygon, negative if counterclockwise ---
                Dim the_area As Double = unEdMath.AreaOfPolygon(_mVertexes)

                If the_area > 0 Then
                    '--- polygon points are anti-clockwise ---
                    '---           -> change to clockwise ---

                    '--- quick solution: reverse the order of the points ---
                    _mVertexes.Reverse()
                End If
            End If

        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:MakeSurePolygonIsAntiClockWise", ex, "", "unEd")
        End Try
    End Sub

    Private Sub MakeSureNeighbouringPointsNotEqual()
        Try
            ' Applies to edges, polygons and LINESTRING3D. Neighbours closer than 0.001 are
            ' thinned out by removing the earlier point of the pair, one point per sweep.
            If _mType = TypeLib.enumGraphicObjectType.UsekObjekt OrElse _mType = TypeLib.enumGraphicObjectType.enumPolygon OrElse _mType = TypeLib.enumGraphicObjectType.LINESTRING3D Then

                Dim the_dist As Double = 0
                Dim the_minimum As Double = 0.001 '--- minimum distance to remove the point in polygon ---

                '--- remove one point per sweep, repeat until no neighbouring points are too close ---
                Do
                    ' After a full sweep with no removal, the_dist holds the last pair's distance,
                    ' which is at least the minimum, so the loop ends. An early Exit For leaves it
                    ' below the minimum, which forces another sweep. Example: A(0,0), B(0,0.0005),
                    ' C(5,0) loses A in the first sweep, and the second sweep finds B to C at
                    ' distance 5 and stops.
                    the_dist = 0
                    For i As Integer = 0 To _mVertexes.Count - 2
                        the_dist = unEdMath.PointToPointDistance(_mVertexes(i), _mVertexes(i + 1), True)
                        If the_dist < the_minimum Then
                            ' If only two points remain and they coincide, both are kept and
                            ' cleanup stops. Lists of zero or one point never enter the For loop,
                            ' and the Loop While test ends the sweep because the count is not
                            ' above 1.
                            If _mVertexes.Count = 2 Then
                                '--- edge has only start and end points, they both are the same ---
                                '--- keep them anyway, to prevent problems in making graphic objects ---

                                Exit Sub
                            Else
                                _mVertexes.RemoveAt(i)
                                Exit For
                            End If
                        End If
                    Next
                Loop While the_dist < the_minimum AndAlso _mVertexes.Count > 1
            End If
        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:MakeSureNeighbouringPointsNotEqual", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub TransferToPoint()
        Try
            ' The centroid has to be taken before the vertices are replaced, because
            ' GetCentroidOfGraphicObject reads this object's current geometry.
            Dim center_pt As TypeLib.unEdPoint = unEdMath.GetCentroidOfGraphicObject(Me)

            _mType = TypeLib.enumGraphicObjectType.Point
            _mVertexes = New List(Of TypeLib.unEdPoint)
            _mVertexes.Add(center_pt)
            _mExtends = New clsExtends(_mVertexes)
            ' Converting to a point discards all parts.
            _mParts = Nothing

        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:TransferToPoint", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub TransferToEdge()
        Try
            _mType = TypeLib.enumGraphicObjectType.UsekObjekt
            ' Existing vertices are kept when there are at least two. Otherwise a 10-unit segment
            ' is built along X from the centroid, so a centroid of (3,4,0) gives the points
            ' (3,4,0) and (13,4,0).
            If _mVertexes.Count < 2 Then

                Dim center_pt As TypeLib.unEdPoint = unEdMath.GetCentroidOfGraphicObject(Me)

                _mVertexes = New List(Of TypeLib.unEdPoint)
                _mVertexes.Add(center_pt)
                _mVertexes.Add(New TypeLib.unEdPoint(center_pt.X + 10, center_pt.Y, center_pt.Z))
            End If
            ' Parts are dropped, and the extents come from the own vertices only. The
            ' duplicate-point cleanup is not run here.
            _mExtends = New clsExtends(_mVertexes)
            _mParts = Nothing

        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:TransferToEdge", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub TransferToRegion()
        Try
            _mType = TypeLib.enumGraphicObjectType.enumPolygon
            ' With fewer than three vertices, a 4 by 4 square is built around the centroid. A
            ' centroid of (10,10) gives (8,12), (8,8), (12,8) and (12,12), all at the centroid's
            ' Z.
            If _mVertexes.Count < 3 Then

                Dim center_pt As TypeLib.unEdPoint = unEdMath.GetCentroidOfGraphicObject(Me)

                _mVertexes = New List(Of TypeLib.unEdPoint)
                '--- create small square region around point ---
                _mVertexes.Add(New TypeLib.unEdPoint(center_pt.X - 2, center_pt.Y + 2, center_pt.Z))
                _mVertexes.Add(New TypeLib.unEdPoint(center_pt.X - 2, center_pt.Y - 2, center_pt.Z))
                _mVertexes.Add(New TypeLib.unEdPoint(center_pt.X + 2, center_pt.Y - 2, center_pt.Z))
                _mVertexes.Add(New TypeLib.unEdPoint(center_pt.X + 2, center_pt.Y + 2, center_pt.Z))
            End If

            ' Orientation is normalised for both kept and generated vertices before the extents
            ' are rebuilt.
            Call MakeSurePolygonIsClockWise()
            _mExtends = New clsExtends(_mVertexes)
            _mParts = Nothing
        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:TransferToRegion", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Only the type tag changes. The vertices are not reshaped and no cleanup runs, so callers
    ''' must make the geometry match the new type themselves.
    ''' </summary>
    Friend Sub ChangeGraphicObjectType(ByVal newGraphicObjectType As TypeLib.enumGraphicObjectType)
        _mType = newGraphicObjectType
    End Sub

    Friend Sub Move(ByVal shift_pt As TypeLib.unEdPoint)
        Try
            If Me.NumberOfParts > 0 Then
                For i As Integer = 0 To _mParts.Count - 1
                    ' Each part must be a clsGraphicObject. Any other IGraphicObject makes
                    ' DirectCast throw, and the catch below logs that error.
                    DirectCast(_mParts(i), clsGraphicObject).Move(shift_pt)
                Next
            End If

            If _mVertexes Is Nothing = False AndAlso _mVertexes.Count > 0 Then
                Dim this_point As TypeLib.unEdPoint = Nothing
                For i As Integer = 0 To _mVertexes.Count - 1
                    this_point = _mVertexes(i)
                    ' Only X and Y are shifted, and Z stays unchanged. For example, a shift of
                    ' (2,-1) moves (3,4,5) to (5,3,5).
                    this_point.X += shift_pt.X
                    this_point.Y += shift_pt.Y

                    ' The changed point is written back into its list slot, so the list holds the
                    ' shifted value.
                    _mVertexes(i) = this_point
                Next
            End If
            ' A single refresh at the end also rebuilds every part's extents, so the parts' own
            ' Move calls do not need to be refreshed separately.
            Call ExtendsRefresh()

        Catch ex As Exception
            Call GlobalWriteError("clsGraphicObject:Move", ex, "", "unEd")
        End Try
    End Sub


End Class
