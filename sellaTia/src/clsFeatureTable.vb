''' <summary>
''' Feature table class: the features of one layer and their attributes in a DataTable
''' </summary>
''' <remarks>
''' Feature i holds row i of the DataTable, so the feature list and the rows keep the same order.
''' Non-spatial tables have rows and no features.
''' </remarks>
Friend Class clsFeatureTable
    Implements TypeLib.IFeatureTable

    '--- class members ---
    Private _mFeatureType As TypeLib.enumFeatureType
    Private _mDataTable As DataTable
    Private _mFeatures As New List(Of TypeLib.IFeature)
    Private _mExtends As New clsExtends
    Private _mDefaultStyle As TypeLib.IGraphicObjectStyle = Nothing
    ''' <summary>
    ''' Cache of GetSubTypeStyles; RefreshSubTypeStyles empties it.
    ''' </summary>
    Private _mSubTypeStyles As Dictionary(Of String, TypeLib.IGraphicObjectStyle) = Nothing
    ''' <summary>
    ''' 0 until GetNextObjectID reads the largest OBJECTID; SetDataTable resets it.
    ''' </summary>
    Private _mNextObjectID As Integer = 0

    ''' <summary>
    ''' The table starts with an empty DataTable of its name; GetNewTable gives it its columns.
    ''' </summary>
    Public Sub New(ByVal table_name As String, ByVal feature_type As TypeLib.enumFeatureType)
        Me.Name = table_name
        _mFeatureType = feature_type
        _mDataTable = New DataTable(table_name)
    End Sub

#Region "properties"
    Public Property Name As String Implements TypeLib.IFeatureTable.Name
    Public Property Description As String = String.Empty Implements TypeLib.IFeatureTable.Description
    Public Property DataSet As String = String.Empty Implements TypeLib.IFeatureTable.DataSet
    Public Property DataSourceName As String = String.Empty Implements TypeLib.IFeatureTable.DataSourceName
    Public Property DataSourceType As TypeLib.enumDataSourceType = TypeLib.enumDataSourceType.dstNone Implements TypeLib.IFeatureTable.DataSourceType
    Public Property DataSourceReference As String = String.Empty

    Public ReadOnly Property FeatureType As TypeLib.enumFeatureType Implements TypeLib.IFeatureTable.FeatureType
        Get
            Return _mFeatureType
        End Get
    End Property

    Public Property DefaultStyle As TypeLib.IGraphicObjectStyle Implements TypeLib.IFeatureTable.DefaultStyle
        Get
            Return _mDefaultStyle
        End Get
        Set(ByVal value As TypeLib.IGraphicObjectStyle)
            _mDefaultStyle = value
        End Set
    End Property

    Public ReadOnly Property DataTable As DataTable Implements TypeLib.IFeatureTable.DataTable
        Get
            Return _mDataTable
        End Get
    End Property

    ''' <summary>
    ''' Column names in the order of the DataTable's columns.
    ''' </summary>
    Public ReadOnly Property ColumnNames As String() Implements TypeLib.IFeatureTable.ColumnNames
        Get
            Return _mDataTable.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName).ToArray
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer Implements TypeLib.IFeatureTable.RowCount
        Get
            Return _mDataTable.Rows.Count
        End Get
    End Property

    Public ReadOnly Property Features As List(Of TypeLib.IFeature) Implements TypeLib.IFeatureTable.Features
        Get
            Return _mFeatures
        End Get
    End Property

    ''' <summary>
    ''' The feature with this sellaTiaID, deleted ones included; Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property Feature(ByVal id As String) As TypeLib.IFeature Implements TypeLib.IFeatureTable.Feature
        Get
            For Each f As TypeLib.IFeature In _mFeatures
                If String.Equals(f.sellaTiaID, id) Then Return f
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Extends As TypeLib.IExtends Implements TypeLib.IFeatureTable.Extends
        Get
            Return _mExtends
        End Get
    End Property
#End Region

#Region "features and rows"
    ''' <summary>
    ''' The box of the enabled features, each refreshed first.
    ''' </summary>
    Public Sub ExtendsRefresh() Implements TypeLib.IFeatureTable.ExtendsRefresh
        _mExtends = New clsExtends
        For Each f As TypeLib.IFeature In _mFeatures
            If f.Enabled AndAlso f.GraphicObject IsNot Nothing Then
                f.GraphicObject.ExtendsRefresh()
                _mExtends.Enlarge(f.GraphicObject.Extends)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the feature with a new row: OBJECTID is the next one, an empty sellaTiaID gets it too,
    ''' and a feature without a style gets a copy of the default style. When the row cannot be added
    ''' (e.g. a duplicate key) the error is logged and feature comes back as Nothing. The insert is
    ''' recorded for Undo.
    ''' </summary>
    Public Sub FeatureAdd(ByRef feature As TypeLib.IFeature) Implements TypeLib.IFeatureTable.FeatureAdd
        Try
            Dim f As clsFeature = DirectCast(feature, clsFeature)
            Dim object_id As Integer = GetNextObjectID()
            If String.IsNullOrEmpty(f.sellaTiaID) Then f.sellaTiaID = object_id.ToString
            If f.Style Is Nothing Then f.Style = clsFeature.GetCopyOfStyle(_mDefaultStyle)

            Dim row As DataRow = _mDataTable.NewRow
            If _mDataTable.Columns.Contains("OBJECTID") Then row("OBJECTID") = object_id
            f.DataRow = row
            f.WriteToDataRow()
            _mDataTable.Rows.Add(row)
            _mNextObjectID = object_id + 1

            f.Parent = Me
            f.Index = _mFeatures.Count
            _mFeatures.Add(f)
            If f.GraphicObject IsNot Nothing Then _mExtends.Enlarge(f.GraphicObject.Extends)
            clsFeature.AddHistoryRecord(Sub() unEdHistory.AddHistoryRecord(Name, f.sellaTiaID))
        Catch ex As Exception
            feature = Nothing
            Call GlobalWriteError("clsFeatureTable:FeatureAdd", ex, Name, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the feature and its row; the features after it move one index down.
    ''' </summary>
    Public Sub FeatureRemove(ByVal index As Integer) Implements TypeLib.IFeatureTable.FeatureRemove
        Try
            Dim row As DataRow = _mFeatures(index).DataRow
            If row IsNot Nothing AndAlso row.RowState <> DataRowState.Detached Then _mDataTable.Rows.Remove(row)
            _mFeatures.RemoveAt(index)
            For i As Integer = index To _mFeatures.Count - 1
                DirectCast(_mFeatures(i), clsFeature).Index = i
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:FeatureRemove", ex, Name, "unEd")
        End Try
    End Sub

    Public Sub ColumnAdd(ByVal column As DataColumn) Implements TypeLib.IFeatureTable.ColumnAdd
        _mDataTable.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' A row of a table without features: the next OBJECTID and the values of the columns it has.
    ''' </summary>
    Public Sub RowAdd(ByVal values As Dictionary(Of String, Object)) Implements TypeLib.IFeatureTable.RowAdd
        Try
            Dim row As DataRow = _mDataTable.NewRow
            If _mDataTable.Columns.Contains("OBJECTID") Then
                row("OBJECTID") = GetNextObjectID()
                _mNextObjectID += 1
            End If
            For Each kvp As KeyValuePair(Of String, Object) In values
                If _mDataTable.Columns.Contains(kvp.Key) Then row(kvp.Key) = If(kvp.Value, DBNull.Value)
            Next
            _mDataTable.Rows.Add(row)
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:RowAdd", ex, Name, "unEd")
        End Try
    End Sub

    Public Sub RowRemove(ByVal index As Integer) Implements TypeLib.IFeatureTable.RowRemove
        _mDataTable.Rows.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Next free OBJECTID: one more than the largest in the DataTable, or than the feature count
    ''' when the table has no OBJECTID.
    ''' </summary>
    Friend Function GetNextObjectID() As Integer
        If _mNextObjectID < 1 Then
            _mNextObjectID = _mFeatures.Count + 1
            If _mDataTable.Columns.Contains("OBJECTID") Then
                Dim max_id As Object = _mDataTable.Compute("MAX(OBJECTID)", "")
                If Not IsDBNull(max_id) Then _mNextObjectID = CInt(max_id) + 1
            End If
        End If
        Return _mNextObjectID
    End Function

    Friend Sub SetDataTable(ByVal data_table As DataTable)
        _mDataTable = data_table
        _mNextObjectID = 0
    End Sub

    ''' <summary>
    ''' Builds one feature per row (none for a non-spatial table), its geometry from the WKB in
    ''' SHAPE, its style from STYLE and its connections from their columns.
    ''' </summary>
    Friend Sub RegenerateGraphicsFromDataTable()
        Try
            _mFeatures.Clear()
            If _mFeatureType <> TypeLib.enumFeatureType.ftNonSpatial Then
                Dim graphic_object_type As TypeLib.enumGraphicObjectType = GetDefaultGraphicObjectType(_mFeatureType)
                For i As Integer = 0 To _mDataTable.Rows.Count - 1
                    Dim f As New clsFeature(graphic_object_type)
                    f.Parent = Me
                    f.Index = i
                    f.DataRow = _mDataTable.Rows(i)
                    f.ReadFromDataRow(graphic_object_type)
                    _mFeatures.Add(f)
                Next
            End If
            Call ExtendsRefresh()
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:RegenerateGraphicsFromDataTable", ex, Name, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Takes a copy of the other table's rows and the features made from them, its default style
    ''' and data source; name and dataset stay.
    ''' </summary>
    Public Sub Copy(ByVal obj As TypeLib.IFeatureTable) Implements TypeLib.IFeatureTable.Copy
        If obj Is Nothing Then Exit Sub
        Me.Description = obj.Description
        Me.DataSourceName = obj.DataSourceName
        Me.DataSourceType = obj.DataSourceType
        _mDefaultStyle = clsFeature.GetCopyOfStyle(obj.DefaultStyle)
        Call SetDataTable(obj.DataTable.Copy)
        _mDataTable.TableName = Name
        Call RegenerateGraphicsFromDataTable()
    End Sub
#End Region

#Region "selection"
    ''' <summary>
    ''' Indexes of the features whose rows match the DataTable.Select filter, in feature order.
    ''' </summary>
    Public Function SelectIndexes(ByVal filter As String) As List(Of Integer) Implements TypeLib.IFeatureTable.SelectIndexes
        Dim indexes As New List(Of Integer)
        Try
            Dim rows As New HashSet(Of DataRow)(_mDataTable.Select(filter))
            For i As Integer = 0 To _mFeatures.Count - 1
                If rows.Contains(_mFeatures(i).DataRow) Then indexes.Add(i)
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:SelectIndexes", ex, filter, "unEd")
        End Try
        Return indexes
    End Function

    Public Function SelectFeatures(ByVal filter As String) As List(Of TypeLib.IFeature) Implements TypeLib.IFeatureTable.SelectFeatures
        Return SelectIndexes(filter).Select(Function(i) _mFeatures(i)).ToList
    End Function

    Public Function SelectObjectIDs(ByVal filter As String) As List(Of String) Implements TypeLib.IFeatureTable.SelectObjectIDs
        Return SelectFeatures(filter).Select(Function(f) f.sellaTiaID).ToList
    End Function

    ''' <summary>
    ''' Sets the selection of every feature and of every row (rows of non-spatial tables too).
    ''' </summary>
    Friend Sub SetSelectedAllFeatures(ByVal value As Boolean)
        For Each f As TypeLib.IFeature In _mFeatures
            f.Selected = value
        Next
        If _mDataTable.Columns.Contains("SELECTED") Then
            For Each row As DataRow In _mDataTable.Rows
                row("SELECTED") = value
            Next
        End If
    End Sub

    Friend Function GetSelectedFeatures() As List(Of TypeLib.IFeature)
        Return _mFeatures.FindAll(Function(f) f.Enabled AndAlso f.Selected)
    End Function

    Friend Function GetListOfDeletedFeaturesIDs() As List(Of String)
        Return _mFeatures.Where(Function(f) Not f.Enabled).Select(Function(f) f.sellaTiaID).ToList
    End Function

    Friend Function GetDeletedFeature(ByVal id As String) As TypeLib.IFeature
        Return _mFeatures.Find(Function(f) Not f.Enabled AndAlso String.Equals(f.sellaTiaID, id))
    End Function

    ''' <summary>
    ''' Distance from p to the nearest enabled feature closer than min_dist: to its vertexes only, or
    ''' to its segments too. pt gets the nearest point and index the feature; both stay when nothing
    ''' is closer, and min_dist comes back.
    ''' </summary>
    Friend Function GetClosestDistance(ByVal p As TypeLib.unEdPoint, ByVal min_dist As Double, ByRef pt As TypeLib.unEdPoint, ByRef index As Integer, Optional ByVal CheckJustPoints As Boolean = False) As Double
        Try
            Dim point_on As New TypeLib.unEdPoint
            For i As Integer = 0 To _mFeatures.Count - 1
                If _mFeatures(i).Enabled AndAlso _mFeatures(i).GraphicObject IsNot Nothing Then
                    Dim go As TypeLib.IGraphicObject = _mFeatures(i).GraphicObject
                    For Each v As TypeLib.unEdPoint In go.Vertexes
                        Dim d As Double = unEdMath.PointToPointDistance(p, v)
                        If d < min_dist Then
                            min_dist = d
                            pt = New TypeLib.unEdPoint(v)
                            index = i
                        End If
                    Next
                    If Not CheckJustPoints AndAlso go.Vertexes.Count > 1 Then
                        Dim d As Double = unEdMath.PointToPolylineDistance(go.Vertexes, p, point_on, go.Type >= TypeLib.enumGraphicObjectType.enumPolygon)
                        If d > -1 AndAlso d < min_dist Then
                            min_dist = d
                            pt = New TypeLib.unEdPoint(point_on)
                            index = i
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:GetClosestDistance", ex, Name, "unEd")
        End Try
        Return min_dist
    End Function

    ''' <summary>
    ''' sellaTiaID of the feature with a vertex nearer to p than GeocodingSnapTolerance, or "".
    ''' </summary>
    Friend Function GetObjectIDWithPointInGeocodingSnapTolerance(ByVal p As TypeLib.unEdPoint) As String
        Dim pt As TypeLib.unEdPoint = Nothing
        Dim index As Integer = -1
        Call GetClosestDistance(p, GeocodingSnapTolerance, pt, index, True)
        Return If(index > -1, _mFeatures(index).sellaTiaID, String.Empty)
    End Function
#End Region

#Region "styles and drawing"
    Friend Sub RefreshSubTypeStyles()
        _mSubTypeStyles = Nothing
    End Sub

    ''' <summary>
    ''' Style of each sub-type, keyed by the sub-type code as text, from the SUB_TYPE relation of the
    ''' table; empty when there is none.
    ''' </summary>
    Friend Function GetSubTypeStyles() As Dictionary(Of String, TypeLib.IGraphicObjectStyle)
        If _mSubTypeStyles Is Nothing Then
            _mSubTypeStyles = New Dictionary(Of String, TypeLib.IGraphicObjectStyle)
            Dim relation As structDataRelations = GetDataRelation(Name, "SUB_TYPE")
            If String.Equals(relation.src_table, Name) AndAlso objTables.ContainsKey(relation.rel_table) Then
                Dim styles As List(Of TypeLib.IGraphicObjectStyle) = GetListOfSubTypeStyleDefinitions(relation)
                Dim rows As DataRowCollection = objTables(relation.rel_table).DataTable.Rows
                For i As Integer = 0 To Math.Min(rows.Count, styles.Count) - 1
                    _mSubTypeStyles(rows(i)(relation.rel_column).ToString) = styles(i)
                Next
            End If
        End If
        Return _mSubTypeStyles
    End Function

    Friend Sub Redraw(ByVal hDc As Graphics, ByVal ZoomRect As Rectangle, ByVal MarginXY As Point, ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                      ByVal DrawVertexes As Boolean, ByVal DrawAsDefault As Boolean, ByVal DrawDirectionArrow As Boolean, ByVal bPrintPlot As Boolean)
        Call RedrawThematicMap(hDc, ZoomRect, MarginXY, ScaleRate, CurrentScale, NoPixelsInMM, -1, DrawVertexes, DrawAsDefault, DrawDirectionArrow, bPrintPlot)
    End Sub

    ''' <summary>
    ''' Draws the enabled features with the style of their range of the thematic map (none for
    ''' index -1), else the default style when DrawAsDefault, else the style of their sub-type, else
    ''' their own style (the default style when they have none). Unless printing, selected features
    ''' are drawn over with the selection pen and brush, and point and region features show a line
    ''' to their To feature when the settings ask for it.
    ''' </summary>
    Friend Sub RedrawThematicMap(ByVal hDc As Graphics, ByVal ZoomRect As Rectangle, ByVal MarginXY As Point, ByVal ScaleRate As Double, ByVal CurrentScale As Double, ByVal NoPixelsInMM As Double, _
                                 ByVal ThemeMapIndex As Integer, ByVal DrawVertexes As Boolean, ByVal DrawAsDefault As Boolean, ByVal DrawDirectionArrow As Boolean, ByVal bPrintPlot As Boolean)
        Try
            Dim sub_type_styles As Dictionary(Of String, TypeLib.IGraphicObjectStyle) = GetSubTypeStyles()
            Dim show_connection As Boolean = (_mFeatureType = TypeLib.enumFeatureType.Point AndAlso bShowPointToConnection) OrElse (_mFeatureType = TypeLib.enumFeatureType.Region AndAlso bShowRegionToConnection)
            For Each f As TypeLib.IFeature In _mFeatures
                If f.Enabled AndAlso f.GraphicObject IsNot Nothing Then
                    Dim style As TypeLib.IGraphicObjectStyle = Nothing
                    If ThemeMapIndex > -1 Then style = DirectCast(f, clsFeature).GetThemaStyle(ThemeMapIndex)
                    If style Is Nothing AndAlso Not DrawAsDefault AndAlso sub_type_styles.ContainsKey(f.SubType.ToString) Then style = sub_type_styles(f.SubType.ToString)
                    If style Is Nothing AndAlso (DrawAsDefault OrElse f.Style Is Nothing) Then style = _mDefaultStyle
                    Call RedrawFeature(hDc, f, ZoomRect, MarginXY, ScaleRate, CurrentScale, NoPixelsInMM, DrawVertexes, DrawDirectionArrow, style, bPrintPlot)

                    If Not bPrintPlot AndAlso f.Selected Then
                        Call RedrawFeature(hDc, f, ZoomRect, MarginXY, ScaleRate, CurrentScale, NoPixelsInMM, False, False, GetSelectionStyle(If(style, f.Style)), bPrintPlot)
                    End If
                    If Not bPrintPlot AndAlso show_connection AndAlso objTables.ContainsKey(f.ToConnection.FeatureTable) Then
                        Dim target As TypeLib.IFeature = objTables(f.ToConnection.FeatureTable).Feature(f.ToConnection.FeatureID)
                        If target IsNot Nothing Then
                            Dim p0 As TypeLib.unEdPoint = GetCentroidOfGraphicObject(f.GraphicObject)
                            Dim p1 As TypeLib.unEdPoint = GetCentroidOfGraphicObject(target.GraphicObject)
                            Dim a, b As Point
                            RecalculateUnitsToPixels(p0.X, p0.Y, a.X, a.Y, ZoomRect, MarginXY, ScaleRate)
                            RecalculateUnitsToPixels(p1.X, p1.Y, b.X, b.Y, ZoomRect, MarginXY, ScaleRate)
                            hDc.DrawLine(If(_mFeatureType = TypeLib.enumFeatureType.Point, PointToConnectionPen, RegionToConnectionPen).GetPen, a, b)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeatureTable:RedrawThematicMap", ex, Name, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' A copy of style with the selection pen and brush (and the pen colour for a text).
    ''' </summary>
    Private Function GetSelectionStyle(ByVal style As TypeLib.IGraphicObjectStyle) As TypeLib.IGraphicObjectStyle
        Dim selection_style As TypeLib.IGraphicObjectStyle = clsFeature.GetCopyOfStyle(style)
        If TypeOf selection_style Is TypeLib.IGraphicObjectEdgeStyle Then DirectCast(selection_style, TypeLib.IGraphicObjectEdgeStyle).Pen = SelectedObjectPen
        If TypeOf selection_style Is TypeLib.IGraphicObjectRegionStyle Then
            DirectCast(selection_style, TypeLib.IGraphicObjectRegionStyle).Pen = SelectedObjectPen
            DirectCast(selection_style, TypeLib.IGraphicObjectRegionStyle).Brush = SelectedObjectBrush
        End If
        If TypeOf selection_style Is TypeLib.IGraphicObjectTextStyle Then
            Dim font As New Style.clsFont
            font.Copy(DirectCast(style, TypeLib.IGraphicObjectTextStyle).Font)
            font.Color = SelectedObjectPen.Color
            DirectCast(selection_style, TypeLib.IGraphicObjectTextStyle).Font = font
        End If
        Return selection_style
    End Function
#End Region

End Class
