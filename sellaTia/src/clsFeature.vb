''' <summary>
''' Feature class: one record of a feature table, with its graphic object, style, connections and
''' attribute row
''' </summary>
''' <remarks>
''' Once the feature is in a table, the system columns of its DataRow (UNEDID, SUB_TYPE, ENABLED,
''' SELECTED, the connections, SHAPE, STYLE) follow every setter, and UNEDID, SUB_TYPE, ENABLED and
''' SELECTED are read back from the row, so filters on the DataTable see the same values.
''' </remarks>
Friend Class clsFeature
    Implements TypeLib.IFeature

    '--- class members ---
    Private _mGraphicObject As TypeLib.IGraphicObject
    Private _mStyle As TypeLib.IGraphicObjectStyle = Nothing
    Private _mDataRow As DataRow = Nothing
    Private _mParent As TypeLib.IFeatureTable = Nothing
    Private _mIndex As Integer = -1
    Private _mID As String = String.Empty
    ''' <summary>
    ''' -999999 marks no sub-type, as the SUB_TYPE column does.
    ''' </summary>
    Private _mSubType As Integer = -999999
    Private _mSelected As Boolean = False
    Private _mEnabled As Boolean = True
    Private WithEvents _mFromConnection As New clsFeatureConnection
    Private WithEvents _mToConnection As New clsFeatureConnection
    ''' <summary>
    ''' Inner lists of the connected features, built by UpdateListOfConnectedFeatures_ByConnectivityRules.
    ''' A connection changed or written with a new feature, or a changed Enabled, of any feature counts
    ''' in _mConnectionChanges, so every list built before it is rebuilt on its next use.
    ''' </summary>
    Private _mListOfUpstreamFeatures As List(Of TypeLib.IFeature) = Nothing
    Private _mListOfDownstreamFeatures As List(Of TypeLib.IFeature) = Nothing
    Private Shared _mConnectionChanges As Long = 0
    Private _mListsBuiltAtChange As Long = -1

    Public Sub New(ByVal graphic_object_type As TypeLib.enumGraphicObjectType)
        Call Me.New(New clsGraphicObject(graphic_object_type))
    End Sub

    Public Sub New(ByVal graphic_object As TypeLib.IGraphicObject)
        Call Me.New(graphic_object, -1, String.Empty)
    End Sub

    ''' <summary>
    ''' The graphic object is kept, not copied. index and id are replaced by the table that adds the
    ''' feature; an empty id is then given the next OBJECTID.
    ''' </summary>
    Public Sub New(ByVal graphic_object As TypeLib.IGraphicObject, ByVal index As Integer, ByVal id As String)
        _mGraphicObject = graphic_object
        _mIndex = index
        If id IsNot Nothing Then _mID = id
    End Sub

#Region "properties"
    Public Property DataRow As DataRow Implements TypeLib.IFeature.DataRow
        Get
            Return _mDataRow
        End Get
        Friend Set(ByVal value As DataRow)
            _mDataRow = value
        End Set
    End Property

    Public Property Parent As TypeLib.IFeatureTable Implements TypeLib.IFeature.Parent
        Get
            Return _mParent
        End Get
        Friend Set(ByVal value As TypeLib.IFeatureTable)
            _mParent = value
        End Set
    End Property

    ''' <summary>
    ''' Position in the Features of the parent table, equal to the row index in its DataTable.
    ''' </summary>
    Public Property Index As Integer Implements TypeLib.IFeature.Index
        Get
            Return _mIndex
        End Get
        Friend Set(ByVal value As Integer)
            _mIndex = value
        End Set
    End Property

    ''' <summary>
    ''' A new ID is carried to the connections of the features that name this feature by its old one,
    ''' unless another feature of the table still holds the old ID (a copy's temporary ID).
    ''' </summary>
    Public Property sellaTiaID As String Implements TypeLib.IFeature.sellaTiaID
        Get
            Return CStr(GetRowValue("UNEDID", _mID))
        End Get
        Set(ByVal value As String)
            Dim old_id As String = Me.sellaTiaID
            _mID = value
            SetRowValue("UNEDID", value)
            If _mParent Is Nothing OrElse String.IsNullOrEmpty(old_id) OrElse String.Equals(old_id, value) OrElse _mParent.Feature(old_id) IsNot Nothing Then Exit Property
            For Each t As clsFeatureTable In objTables.Values
                For Each f As TypeLib.IFeature In t.Features
                    For Each c As TypeLib.IFeatureConnection In {f.FromConnection, f.ToConnection}
                        If String.Equals(c.FeatureTable, _mParent.Name) AndAlso String.Equals(c.FeatureID, old_id) Then c.FeatureID = value
                    Next
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' Setting the graphic object writes its WKB into SHAPE; changes made inside the object reach
    ''' the row when it is set again (as SetValueOfGraphicObjectVertexes does). A changed shape is
    ''' recorded for Undo, the shape before it read from the row.
    ''' </summary>
    Public Property GraphicObject As TypeLib.IGraphicObject Implements TypeLib.IFeature.GraphicObject
        Get
            Return _mGraphicObject
        End Get
        Set(ByVal value As TypeLib.IGraphicObject)
            _mGraphicObject = value
            If value IsNot Nothing AndAlso _mDataRow IsNot Nothing Then
                Dim before() As Byte = ReplaceRowBytes("SHAPE", GetWKBByteArrayFromGraphicObject(value))
                If before IsNot Nothing Then AddHistoryRecord(Sub() unEdHistory.AddHistoryRecord(_mParent.Name, sellaTiaID, unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(0, before, value.Type), value))
            End If
        End Set
    End Property

    Public Property Style As TypeLib.IGraphicObjectStyle Implements TypeLib.IFeature.Style
        Get
            Return _mStyle
        End Get
        Set(ByVal value As TypeLib.IGraphicObjectStyle)
            _mStyle = value
            If value IsNot Nothing AndAlso _mDataRow IsNot Nothing Then
                Dim before() As Byte = ReplaceRowBytes("STYLE", GetByteArrayFromGraphicObjectStyle(value))
                If before IsNot Nothing Then AddHistoryRecord(Sub() unEdHistory.AddHistoryRecord(_mParent.Name, sellaTiaID, GetGraphicObjectStyleFromByteArray(before), value))
            End If
        End Set
    End Property

    Public Property SubType As Integer Implements TypeLib.IFeature.SubType
        Get
            Return CInt(GetRowValue("SUB_TYPE", _mSubType))
        End Get
        Set(ByVal value As Integer)
            Dim before As Integer = Me.SubType
            _mSubType = value
            SetRowValue("SUB_TYPE", value)
            If value <> before AndAlso _mParent IsNot Nothing Then AddHistoryRecord(Sub() unEdHistory.AddHistoryRecord(_mParent.Name, sellaTiaID, "SUB_TYPE", before, value))
        End Set
    End Property

    Public Property Selected As Boolean Implements TypeLib.IFeature.Selected
        Get
            Return CBool(GetRowValue("SELECTED", _mSelected))
        End Get
        Set(ByVal value As Boolean)
            _mSelected = value
            SetRowValue("SELECTED", value)
        End Set
    End Property

    ''' <summary>
    ''' A deleted feature stays in its table with Enabled False, so it can be undeleted. Deleting or
    ''' undeleting a feature of a table is recorded for Undo.
    ''' </summary>
    Public Property Enabled As Boolean Implements TypeLib.IFeature.Enabled
        Get
            Return CBool(GetRowValue("ENABLED", _mEnabled))
        End Get
        Set(ByVal value As Boolean)
            Dim changed As Boolean = (value <> Me.Enabled)
            _mEnabled = value
            SetRowValue("ENABLED", value)
            If changed Then _mConnectionChanges += 1
            If changed AndAlso _mParent IsNot Nothing Then AddHistoryRecord(Sub() unEdHistory.AddHistoryRecord(_mParent.Name, Me.sellaTiaID))
        End Set
    End Property

    ''' <summary>
    ''' A change made in the running program is recorded (record calls an AddHistoryRecord of
    ''' unEdHistory); a load, an undo or redo, or a plug-in that switched the records off
    ''' (IsReSetingHistory) records nothing.
    ''' </summary>
    Friend Shared Sub AddHistoryRecord(ByVal record As Action)
        If Not unEdHistory.IsReSetingHistory AndAlso My.Application.OpenForms("unEdMDIForm") IsNot Nothing Then record()
    End Sub

    ''' <summary>
    ''' The values are copied into the feature's own connection, so a connection object given to
    ''' two features is not shared; Nothing empties the connection. Never returns Nothing.
    ''' </summary>
    Public Property FromConnection As TypeLib.IFeatureConnection Implements TypeLib.IFeature.FromConnection
        Get
            Return _mFromConnection
        End Get
        Set(ByVal value As TypeLib.IFeatureConnection)
            _mFromConnection.Copy(If(value, New clsFeatureConnection))
        End Set
    End Property

    Public Property ToConnection As TypeLib.IFeatureConnection Implements TypeLib.IFeature.ToConnection
        Get
            Return _mToConnection
        End Get
        Set(ByVal value As TypeLib.IFeatureConnection)
            _mToConnection.Copy(If(value, New clsFeatureConnection))
        End Set
    End Property

    Private Sub FromConnection_DataChanged() Handles _mFromConnection.DataChanged
        Call WriteConnection("FROM_FEATURE", _mFromConnection)
    End Sub

    Private Sub ToConnection_DataChanged() Handles _mToConnection.DataChanged
        Call WriteConnection("TO_FEATURE", _mToConnection)
    End Sub
#End Region

#Region "data row"
    ''' <summary>
    ''' The row's value when the row has the column and it is not null, else default_value.
    ''' </summary>
    Private Function GetRowValue(ByVal column_name As String, ByVal default_value As Object) As Object
        If _mDataRow IsNot Nothing AndAlso _mDataRow.Table.Columns.Contains(column_name) AndAlso Not _mDataRow.IsNull(column_name) Then
            Return _mDataRow(column_name)
        End If
        Return default_value
    End Function

    ''' <summary>
    ''' Columns the row lacks are skipped; Nothing is written as DBNull.
    ''' </summary>
    Private Sub SetRowValue(ByVal column_name As String, ByVal value As Object)
        If _mDataRow IsNot Nothing AndAlso _mDataRow.Table.Columns.Contains(column_name) Then
            _mDataRow(column_name) = If(value, DBNull.Value)
        End If
    End Sub

    ''' <summary>
    ''' Writes bytes into the row's column; returns the bytes it held before when the feature is in
    ''' a table and they differ, else Nothing.
    ''' </summary>
    Private Function ReplaceRowBytes(ByVal column_name As String, ByVal bytes() As Byte) As Byte()
        Dim before() As Byte = TryCast(GetRowValue(column_name, Nothing), Byte())
        SetRowValue(column_name, bytes)
        If _mParent Is Nothing OrElse before Is Nothing OrElse before.SequenceEqual(bytes) Then Return Nothing
        Return before
    End Function

    Private Sub WriteConnection(ByVal column_name As String, ByVal connection As clsFeatureConnection)
        _mConnectionChanges += 1
        SetRowValue(column_name, connection.FeatureTable)
        SetRowValue(column_name & "_ID", connection.FeatureID)
        SetRowValue(column_name & "_ADDRESS", connection.FeatureAddress)
    End Sub

    ''' <summary>
    ''' Writes the feature into its new row, with DATUM set to now (FeatureAdd).
    ''' </summary>
    Friend Sub WriteToDataRow()
        SetRowValue("UNEDID", _mID)
        SetRowValue("SUB_TYPE", _mSubType)
        SetRowValue("ENABLED", _mEnabled)
        SetRowValue("SELECTED", _mSelected)
        Call WriteConnection("FROM_FEATURE", _mFromConnection)
        Call WriteConnection("TO_FEATURE", _mToConnection)
        Me.GraphicObject = _mGraphicObject
        Me.Style = _mStyle
        SetRowValue("DATUM", Now)
    End Sub

    ''' <summary>
    ''' Takes geometry (WKB in SHAPE, of graphic_object_type unless its type byte says otherwise),
    ''' style and connections from the row (RegenerateGraphicsFromDataTable). An empty SHAPE keeps
    ''' the current graphic object; an empty STYLE gives a copy of the table's default style, as
    ''' FeatureAdd does.
    ''' </summary>
    Friend Sub ReadFromDataRow(ByVal graphic_object_type As TypeLib.enumGraphicObjectType)
        Dim shape() As Byte = TryCast(GetRowValue("SHAPE", Nothing), Byte())
        If shape IsNot Nothing AndAlso shape.Length > 0 Then
            Dim position As Integer = 0
            Dim go As TypeLib.IGraphicObject = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(position, shape, graphic_object_type)
            If go IsNot Nothing Then _mGraphicObject = go
        End If
        _mStyle = GetGraphicObjectStyleFromByteArray(TryCast(GetRowValue("STYLE", Nothing), Byte()))
        If _mStyle Is Nothing Then Me.Style = GetCopyOfStyle(_mParent.DefaultStyle)
        _mFromConnection = New clsFeatureConnection(CStr(GetRowValue("FROM_FEATURE", "")), CStr(GetRowValue("FROM_FEATURE_ID", "")), CSng(GetRowValue("FROM_FEATURE_ADDRESS", -1)))
        _mToConnection = New clsFeatureConnection(CStr(GetRowValue("TO_FEATURE", "")), CStr(GetRowValue("TO_FEATURE_ID", "")), CSng(GetRowValue("TO_FEATURE_ADDRESS", -1)))
    End Sub

    ''' <summary>
    ''' Copies the values of the columns both rows have, system columns and the primary key
    ''' excepted, so the copy keeps its own identity and state.
    ''' </summary>
    Friend Sub CopyAttributesData(ByVal source_row As DataRow)
        Try
            If _mDataRow Is Nothing OrElse source_row Is Nothing Then Exit Sub
            For Each col As DataColumn In _mDataRow.Table.Columns
                If source_row.Table.Columns.Contains(col.ColumnName) AndAlso Not unEdSystemColumns.Contains(col.ColumnName) _
                    AndAlso Not _mDataRow.Table.PrimaryKey.Contains(col) AndAlso Not col.ReadOnly Then
                    _mDataRow(col) = source_row(col.ColumnName)
                End If
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeature:CopyAttributesData", ex, "", "unEd")
        End Try
    End Sub
#End Region

#Region "copy and style"
    ''' <summary>
    ''' Copies geometry, style, sub-type, connections and attributes (when both have rows); the ID,
    ''' selection and enabled state stay. The graphic object keeps the source's type.
    ''' </summary>
    Public Sub Copy(ByVal obj As TypeLib.IFeature) Implements TypeLib.IFeature.Copy
        If obj Is Nothing Then Exit Sub
        Dim go As New clsGraphicObject(obj.GraphicObject.Type)
        go.Copy(obj.GraphicObject)
        Me.GraphicObject = go
        Me.Style = GetCopyOfStyle(obj.Style)
        Me.SubType = obj.SubType
        Me.FromConnection = obj.FromConnection
        Me.ToConnection = obj.ToConnection
        Call CopyAttributesData(obj.DataRow)
    End Sub

    ''' <summary>
    ''' A new style object of the same kind with the values of style; Nothing for Nothing.
    ''' </summary>
    Friend Shared Function GetCopyOfStyle(ByVal style As TypeLib.IGraphicObjectStyle) As TypeLib.IGraphicObjectStyle
        If style Is Nothing Then Return Nothing
        Dim new_style As TypeLib.IGraphicObjectStyle = CreateNewGraphicObjectStyle(style.FeatureType)
        If new_style IsNot Nothing Then new_style.Copy(style)
        Return new_style
    End Function

    ''' <summary>
    ''' The feature takes a copy, so later edits of style do not reach it.
    ''' </summary>
    Friend Sub ApplyStyle(ByVal style As TypeLib.IGraphicObjectStyle)
        Me.Style = GetCopyOfStyle(style)
    End Sub

    ''' <summary>
    ''' The style of the first range of the thematic map that the value of its source column falls
    ''' in: equal to single_value when the range has one, else between min_value and max_value.
    ''' Nothing when no range matches.
    ''' </summary>
    Friend Function GetThemaStyle(ByVal thematic_map_index As Integer) As TypeLib.IGraphicObjectStyle
        Try
            Dim tm As structThematicMap = objThematicMaps(thematic_map_index)
            Dim value As Object = GetRowValue(tm.src_column, Nothing)
            If value Is Nothing OrElse tm.RangeArray Is Nothing Then Return Nothing
            For Each range As structThematicMapRange In tm.RangeArray
                If Not String.IsNullOrEmpty(range.single_value) Then
                    If String.Equals(range.single_value, value.ToString) Then Return range.Style
                ElseIf IsNumeric(value) AndAlso range.min_value <= CDbl(value) AndAlso CDbl(value) <= range.max_value Then
                    Return range.Style
                End If
            Next
        Catch ex As Exception
            Call GlobalWriteError("clsFeature:GetThemaStyle", ex, "", "unEd")
        End Try
        Return Nothing
    End Function
#End Region

#Region "line features"
    ''' <summary>
    ''' Turns the line round: From and To connections change places and the vertexes are reversed,
    ''' so the first vertex stays at the From feature.
    ''' </summary>
    Friend Sub SwapConnections()
        Dim from_connection As New clsFeatureConnection(_mFromConnection)
        Me.FromConnection = _mToConnection
        Me.ToConnection = from_connection
        Dim vertexes As List(Of TypeLib.unEdPoint) = GetHardCopyOfListOfVertexes(_mGraphicObject.Vertexes)
        vertexes.Reverse()
        Call SetValueOfGraphicObjectVertexes(vertexes, Me, True)
    End Sub

    ''' <summary>
    ''' Trims or extends the line to line_length at its end (is_from_start) or at its start.
    ''' </summary>
    Friend Sub SetLineLength(ByVal line_length As Single, ByVal is_from_start As Boolean)
        Call SetValueOfGraphicObjectVertexes(unEdMath.AdjustPolylineLength(GetHardCopyOfListOfVertexes(_mGraphicObject.Vertexes), line_length, is_from_start), Me, True)
    End Sub
#End Region

#Region "connected features"
    ''' <summary>
    ''' The rules whose edge table is this feature's table and that apply on edit (on_edit) or on
    ''' create (on_create) connect the line's first and last vertexes to the features of their From
    ''' and To tables found there within the geocoding snap tolerance. Then the inner lists of the
    ''' connected features are rebuilt from the connections.
    ''' </summary>
    Friend Sub UpdateListOfConnectedFeatures_ByConnectivityRules(ByVal on_edit As Boolean, ByVal on_create As Boolean)
        Try
            If _mParent IsNot Nothing AndAlso _mGraphicObject IsNot Nothing AndAlso _mGraphicObject.Vertexes.Count > 1 Then
                For Each rule As structConnectivityRules In objConRules
                    If String.Equals(rule.via_feature, _mParent.Name) AndAlso ((on_edit AndAlso rule.on_edit_apply) OrElse (on_create AndAlso rule.on_create_apply)) Then
                        Call ConnectEndByRule(_mFromConnection, rule.from_feature, _mGraphicObject.Vertexes(0))
                        Call ConnectEndByRule(_mToConnection, rule.to_feature, _mGraphicObject.Vertexes(_mGraphicObject.Vertexes.Count - 1))
                    End If
                Next
            End If
            _mListOfUpstreamFeatures = GetNextUpstreamFeatures()
            _mListOfDownstreamFeatures = GetNextDownstreamFeatures()
            _mListsBuiltAtChange = _mConnectionChanges
        Catch ex As Exception
            Call GlobalWriteError("clsFeature:UpdateListOfConnectedFeatures_ByConnectivityRules", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ConnectEndByRule(ByVal connection As clsFeatureConnection, ByVal table_name As String, ByVal end_point As TypeLib.unEdPoint)
        If Not String.IsNullOrEmpty(table_name) AndAlso objTables.ContainsKey(table_name) Then
            Dim id As String = objTables(table_name).GetObjectIDWithPointInGeocodingSnapTolerance(end_point)
            If id.Length > 0 Then
                connection.FeatureTable = table_name
                connection.FeatureID = id
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inner list of the features upstream: built on first use and again after any connection
    ''' changed.
    ''' </summary>
    Friend Function GetListOfUpstreamFeatures() As List(Of TypeLib.IFeature)
        If _mListsBuiltAtChange <> _mConnectionChanges Then Call UpdateListOfConnectedFeatures_ByConnectivityRules(False, False)
        Return _mListOfUpstreamFeatures
    End Function

    Friend Function GetListOfDownstreamFeatures() As List(Of TypeLib.IFeature)
        If _mListsBuiltAtChange <> _mConnectionChanges Then Call UpdateListOfConnectedFeatures_ByConnectivityRules(False, False)
        Return _mListOfDownstreamFeatures
    End Function

    ''' <summary>
    ''' The feature of the From connection and the enabled features whose To connection is this
    ''' feature, as the connections are now.
    ''' </summary>
    Friend Function GetNextUpstreamFeatures() As List(Of TypeLib.IFeature)
        Return GetConnectedFeatures(_mFromConnection, False)
    End Function

    ''' <summary>
    ''' The feature of the To connection and the enabled features whose From connection is this
    ''' feature.
    ''' </summary>
    Friend Function GetNextDownstreamFeatures() As List(Of TypeLib.IFeature)
        Return GetConnectedFeatures(_mToConnection, True)
    End Function

    Private Function GetConnectedFeatures(ByVal own_connection As clsFeatureConnection, ByVal by_from_connection As Boolean) As List(Of TypeLib.IFeature)
        Dim list As New List(Of TypeLib.IFeature)
        If objTables.ContainsKey(own_connection.FeatureTable) Then
            Dim f As TypeLib.IFeature = objTables(own_connection.FeatureTable).Feature(own_connection.FeatureID)
            If f IsNot Nothing AndAlso f.Enabled Then list.Add(f)
        End If
        If _mParent Is Nothing Then Return list
        Dim table_name As String = _mParent.Name
        Dim id As String = Me.sellaTiaID
        For Each t As clsFeatureTable In objTables.Values
            For Each f As TypeLib.IFeature In t.Features
                Dim c As TypeLib.IFeatureConnection = If(by_from_connection, f.FromConnection, f.ToConnection)
                If String.Equals(c.FeatureID, id) AndAlso String.Equals(c.FeatureTable, table_name) AndAlso f.Enabled AndAlso Not list.Contains(f) Then list.Add(f)
            Next
        Next
        Return list
    End Function
#End Region

End Class
