''' <summary>
''' Keeps an axis-aligned bounding box of 2D points as four doubles, grows it from single points,
''' point lists, point arrays or other boxes, and answers containment and overlap tests. A box built
''' by the parameterless constructor is empty: the minimums are Double.MaxValue and the maximums are
''' Double.MinValue, so the first point taken in becomes both bounds. The setters, Copy, the
''' four-value constructor and each Enlarge that takes in data end in CheckAndEnlargeExtends. That
''' call pads any axis narrower than 0.2, so later tests never face a zero-width box.
''' </summary>
<Serializable()> Friend Class clsExtends
    Implements sellaTia.TypeLib.IExtends

    ''' <summary>
    ''' Serialized with the instance; the getters read these fields directly, so callers see the
    ''' padded values.
    ''' </summary>
    Dim _mXmin As Double, _mXmax As Double, _mYmin As Double, _mYmax As Double

    ''' <summary>
    ''' Leaves the empty sentinel state without padding; MaxValue minus MinValue overflows to
    ''' infinity, so CheckAndEnlargeExtends would not touch it anyway.
    ''' </summary>
    Public Sub New()
        _mXmin = [Double].MaxValue
        _mXmax = [Double].MinValue
        _mYmin = [Double].MaxValue
        _mYmax = [Double].MinValue
    End Sub

    ''' <summary>
    ''' Starts empty and then grows, so a Nothing or empty list yields the unpadded empty box.
    ''' </summary>
    Public Sub New(point_list As List(Of sellaTia.TypeLib.unEdPoint))
        Me.New()
        Me.Enlarge(point_list)
    End Sub

    ''' <summary>
    ''' Takes the values as given with no swap of min and max; only a span under 0.2 is changed, so
    ''' (0, 0, 0.1, 5) becomes X -0.2..0.3.
    ''' </summary>
    Public Sub New(x_min As Double, y_min As Double, x_max As Double, y_max As Double)
        _mXmin = x_min
        _mXmax = x_max
        _mYmin = y_min
        _mYmax = y_max
        Me.CheckAndEnlargeExtends()
    End Sub

    ''' <summary>
    ''' A Nothing source leaves this box unchanged; otherwise all four bounds are replaced and then
    ''' padded.
    ''' </summary>
    Public Sub Copy(obj As sellaTia.TypeLib.IExtends) Implements TypeLib.IExtends.Copy
        If Not obj Is Nothing Then
            With obj
                _mXmin = .Xmin
                _mXmax = .Xmax
                _mYmin = .Ymin
                _mYmax = .Ymax
            End With
            Me.CheckAndEnlargeExtends()
        End If
    End Sub

    Public Property Xmin As Double Implements TypeLib.IExtends.Xmin
        Get
            Return _mXmin
        End Get
        Set(value As Double)
            ' Padding runs on every set, so setting Xmin equal to Xmax widens both by 0.2 at once.
            _mXmin = value
            Me.CheckAndEnlargeExtends()
        End Set
    End Property

    Public Property Xmax As Double Implements TypeLib.IExtends.Xmax
        Get
            Return _mXmax
        End Get
        Set(value As Double)
            _mXmax = value
            Me.CheckAndEnlargeExtends()
        End Set
    End Property

    Public Property Ymin As Double Implements TypeLib.IExtends.Ymin
        Get
            Return _mYmin
        End Get
        Set(value As Double)
            _mYmin = value
            Me.CheckAndEnlargeExtends()
        End Set
    End Property

    Public Property Ymax As Double Implements TypeLib.IExtends.Ymax
        Get
            Return _mYmax
        End Get
        Set(value As Double)
            _mYmax = value
            Me.CheckAndEnlargeExtends()
        End Set
    End Property

    ''' <summary>
    ''' A lone point on an empty box gives a padded square: (3, 5) becomes X 2.8..3.2 and Y
    ''' 4.8..5.2.
    ''' </summary>
    Public Sub Enlarge(target_point As TypeLib.unEdPoint)
        If _mXmin > target_point.X Then _mXmin = target_point.X
        If _mXmax < target_point.X Then _mXmax = target_point.X
        If _mYmin > target_point.Y Then _mYmin = target_point.Y
        If _mYmax < target_point.Y Then _mYmax = target_point.Y
        Me.CheckAndEnlargeExtends()
    End Sub

    ''' <summary>
    ''' Padding runs once after the whole loop, not per point, so only the final span matters.
    ''' </summary>
    Public Sub Enlarge(target_point_list As List(Of TypeLib.unEdPoint))
        If Not target_point_list Is Nothing AndAlso target_point_list.Count > 0 Then
            Dim cnt As Integer

            For cnt = 0 To target_point_list.Count - 1
                If _mXmin > target_point_list(cnt).X Then _mXmin = target_point_list(cnt).X
                If _mXmax < target_point_list(cnt).X Then _mXmax = target_point_list(cnt).X
                If _mYmin > target_point_list(cnt).Y Then _mYmin = target_point_list(cnt).Y
                If _mYmax < target_point_list(cnt).Y Then _mYmax = target_point_list(cnt).Y
            Next

            Me.CheckAndEnlargeExtends()
        End If
    End Sub

    ''' <summary>
    ''' Same bound update as the list overload; Nothing or zero length skips both the loop and the
    ''' padding.
    ''' </summary>
    Public Sub Enlarge(target_point_array() As TypeLib.unEdPoint)
        If Not target_point_array Is Nothing AndAlso target_point_array.Length > 0 Then
            Dim cnt As Integer

            For cnt = 0 To target_point_array.Length - 1
                If _mXmin > target_point_array(cnt).X Then _mXmin = target_point_array(cnt).X
                If _mXmax < target_point_array(cnt).X Then _mXmax = target_point_array(cnt).X
                If _mYmin > target_point_array(cnt).Y Then _mYmin = target_point_array(cnt).Y
                If _mYmax < target_point_array(cnt).Y Then _mYmax = target_point_array(cnt).Y
            Next

            Me.CheckAndEnlargeExtends()
        End If
    End Sub

    Public Sub Enlarge(target_extends As TypeLib.IExtends)
        If Not target_extends Is Nothing Then
            If _mXmin > target_extends.Xmin Then _mXmin = target_extends.Xmin
            If _mXmax < target_extends.Xmax Then _mXmax = target_extends.Xmax
            If _mYmin > target_extends.Ymin Then _mYmin = target_extends.Ymin
            If _mYmax < target_extends.Ymax Then _mYmax = target_extends.Ymax
        End If
        ' Runs even when the argument is Nothing, which has no effect on an already valid box.
        Me.CheckAndEnlargeExtends()
    End Sub

    ''' <summary>
    ''' Both edges are inclusive; a NaN coordinate fails every comparison, so the result is False.
    ''' </summary>
    Friend Function Contains(p As TypeLib.unEdPoint) As Boolean
        Contains = False
        If _mXmin <= p.X AndAlso p.X <= _mXmax AndAlso _mYmin <= p.Y AndAlso p.Y <= _mYmax Then
            Contains = True
        End If
    End Function

    ''' <summary>
    ''' True only when both corners of e lie inside this box, edges included.
    ''' </summary>
    Friend Function Contains(e As TypeLib.IExtends) As Boolean
        Contains = False
        If _mXmin <= e.Xmin AndAlso e.Xmin <= _mXmax AndAlso _mXmin <= e.Xmax AndAlso e.Xmax <= _mXmax AndAlso _mYmin <= e.Ymin AndAlso e.Ymin <= _mYmax AndAlso _mYmin <= e.Ymax AndAlso e.Ymax <= _mYmax Then
            Contains = True
        End If
    End Function

    ''' <summary>
    ''' The mirror of Contains(IExtends): both corners of this box must lie inside e.
    ''' </summary>
    Friend Function IsContainedBy(e As TypeLib.IExtends) As Boolean
        IsContainedBy = False
        If e.Xmin <= _mXmin AndAlso _mXmin <= e.Xmax AndAlso e.Xmin <= _mXmax AndAlso _mXmax <= e.Xmax AndAlso e.Ymin <= _mYmin AndAlso _mYmin <= e.Ymax AndAlso e.Ymin <= _mYmax AndAlso _mYmax <= e.Ymax Then
            IsContainedBy = True
        End If
    End Function

    ''' <summary>
    ''' Rejects NaN before comparing and reads the bounds through the properties rather than the
    ''' fields.
    ''' </summary>
    Friend Function Intersects(p As TypeLib.unEdPoint) As Boolean
        If Double.IsNaN(p.X) OrElse Double.IsNaN(p.Y) Then
            Intersects = False
        Else
            Intersects = ((p.X >= Me.Xmin AndAlso p.X <= Me.Xmax) AndAlso (p.Y >= Me.Ymin AndAlso p.Y <= Me.Ymax))
        End If
    End Function

    ''' <summary>
    ''' Separating-axis test: any gap on either axis rules out overlap, and touching edges count as
    ''' overlap, so e.Xmax = Xmin returns True.
    ''' </summary>
    Friend Function Intersects(e As TypeLib.IExtends) As Boolean
        If e.Xmax < _mXmin Then
            Intersects = False
        ElseIf e.Ymax < _mYmin Then
            Intersects = False
        ElseIf e.Xmin > _mXmax Then
            Intersects = False
        ElseIf e.Ymin > _mYmax Then
            Intersects = False
        Else
            Intersects = True
        End If
    End Function

    ''' <summary>
    ''' Discards the old bounds before rebuilding; for a Nothing or empty list the box stays in the
    ''' empty sentinel state.
    ''' </summary>
    Friend Sub Refresh(point_list As List(Of TypeLib.unEdPoint))
        _mXmin = [Double].MaxValue
        _mXmax = [Double].MinValue
        _mYmin = [Double].MaxValue
        _mYmax = [Double].MinValue
        Me.Enlarge(point_list)
    End Sub

    ''' <summary>
    ''' Widens each collapsed axis symmetrically by eps on each side, so the final span is at least
    ''' 0.4.
    ''' </summary>
    Private Sub CheckAndEnlargeExtends()
        Dim eps As Double = 0.2
        ' Math.Abs makes an inverted but narrow pair, such as min 1.1 and max 1.0, pad as well.
        If Math.Abs(_mXmin - _mXmax) < eps Then
            _mXmin -= eps
            _mXmax += eps
        End If
        If Math.Abs(_mYmin - _mYmax) < eps Then
            _mYmin -= eps
            _mYmax += eps
        End If
    End Sub


End Class
