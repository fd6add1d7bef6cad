Imports System.Data.OleDb
Imports System.Globalization
Imports sellaTia.TypeLib

''' <summary>
''' Feature tables of the project: their creation and system columns, the byte and text forms of a
''' style, sub-types, data relations, connectivity rules and the data transfer and attribute
''' synchronization jobs.
''' </summary>
Module unEdFeatures

#Region "tables"
    ''' <summary>
    ''' A system feature table is one whose connectivity is defined by the classification system,
    ''' i.e. one that a connectivity rule names.
    ''' </summary>
    Public Function IsSystemFeatureTable(ByVal table_name As String) As Boolean
        For Each r As structConnectivityRules In objConRules
            If String.Equals(r.from_feature, table_name) OrElse String.Equals(r.to_feature, table_name) OrElse String.Equals(r.via_feature, table_name) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The tables that the connectivity rules connect with this one: the end tables of an edge
    ''' table, the edge tables of an end table. Nothing when no rule names the table.
    ''' </summary>
    Public Function CR_GetListOfConnectableTables(ByVal table_name As String) As List(Of String)
        Dim list As List(Of String) = Nothing
        For Each r As structConnectivityRules In objConRules
            Dim names() As String = Nothing
            If String.Equals(r.via_feature, table_name) Then
                names = New String() {r.from_feature, r.to_feature}
            ElseIf String.Equals(r.from_feature, table_name) OrElse String.Equals(r.to_feature, table_name) Then
                names = New String() {r.via_feature}
            End If
            If names IsNot Nothing Then
                If list Is Nothing Then list = New List(Of String)
                For Each n As String In names
                    If Not String.IsNullOrEmpty(n) AndAlso Not list.Contains(n) Then list.Add(n)
                Next
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' A new feature table with its DataTable and the system columns of its feature type; it is not
    ''' added to objTables. A table without a name is named by the time. Every table keeps its rows
    ''' in its DataTable, with or without a database behind it.
    ''' </summary>
    Public Function GetNewTable(ByVal Name As String, ByVal FeatureType As enumFeatureType, ByVal WithDatabase As Boolean) As IFeatureTable
        If Name Is Nothing Then Name = "Now_" & Now.ToString("HH_mm_ss_ff")
        Dim t As New clsFeatureTable(Name, FeatureType)
        ' a table without features keeps the record columns that the table window and the queries filter on
        AddSystemColumns(t.DataTable, If(FeatureType = enumFeatureType.ftNonSpatial, {"OBJECTID", "ENABLED", "SELECTED"}, New String() {}))
        t.DefaultStyle = CreateNewGraphicObjectStyle(FeatureType)
        Return t
    End Function

    ''' <summary>
    ''' Creates the table in objTables. A name already in use gets the time appended, so the table
    ''' is the last one of objTables. An empty description is the name.
    ''' </summary>
    Public Sub CreateNewTable(ByVal table_name As String, ByVal dataset As String, ByVal FeatureType As enumFeatureType, Optional ByVal description As String = "")
        Try
            While objTables.ContainsKey(table_name)
                table_name &= "_" & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString
            End While
            Dim t As clsFeatureTable = GetNewTable(table_name, FeatureType, True)
            t.DataSet = dataset
            ' a table the program makes keeps its rows in the project; the loaders set the source they read
            t.DataSourceType = enumDataSourceType.unEd
            t.Description = If(description.Length > 0, description, table_name)
            objTables.Add(table_name, t)
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:CreateNewTable", ex, table_name, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the system columns that the table lacks, so that its features can be inserted with
    ''' their geometry, style, sub-type and connections.
    ''' </summary>
    Friend Sub ConRule_MakeSureIsPossibleToInsert(ByVal table_name As String)
        Try
            If objTables.ContainsKey(table_name) AndAlso objTables(table_name).DataTable IsNot Nothing Then AddSystemColumns(objTables(table_name).DataTable)
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:ConRule_MakeSureIsPossibleToInsert", ex, table_name, "unEd")
        End Try
    End Sub

    Private Sub AddSystemColumns(ByVal dt As DataTable, ByVal ParamArray only() As String)
        Dim columns() As Object = {"OBJECTID", GetType(Integer), "UNEDID", GetType(String), "ENABLED", GetType(Boolean), "SELECTED", GetType(Boolean), _
                                   "SUB_TYPE", GetType(Integer), "FROM_FEATURE", GetType(String), "FROM_FEATURE_ID", GetType(String), "FROM_FEATURE_ADDRESS", GetType(Single), _
                                   "TO_FEATURE", GetType(String), "TO_FEATURE_ID", GetType(String), "TO_FEATURE_ADDRESS", GetType(Single), _
                                   "SHAPE", GetType(Byte()), "STYLE", GetType(Byte()), "DATUM", GetType(DateTime)}
        For i As Integer = 0 To columns.Length - 1 Step 2
            If Not dt.Columns.Contains(CStr(columns(i))) AndAlso (only.Length = 0 OrElse only.Contains(CStr(columns(i)))) Then
                Dim c As New DataColumn(CStr(columns(i)), CType(columns(i + 1), Type))
                If c.DataType Is GetType(Boolean) Then c.DefaultValue = String.Equals(c.ColumnName, "ENABLED")
                dt.Columns.Add(c)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Position of the table among the keys of objTables, searched from start_index; -1 when absent.
    ''' </summary>
    Public Function GetTableIndex(ByVal table_name As String, Optional ByVal start_index As Integer = 0) As Integer
        Dim keys As List(Of String) = objTables.Keys.ToList
        Return If(start_index < keys.Count, keys.IndexOf(table_name, start_index), -1)
    End Function

    ''' <summary>
    ''' The source table of the label definition that fills this annotation table, or "".
    ''' </summary>
    Public Function GetSourceTableOfAnnotationTable(ByVal table_name As String) As String
        For Each ld As structLabelDef In objLabelDefinition
            If String.Equals(ld.target_table, table_name) Then Return ld.source_table
        Next
        Return ""
    End Function
#End Region

#Region "style: bytes and text"
    ''' <summary>
    ''' The byte form of a style, stored in the STYLE columns, is the UTF-8 of its text form.
    ''' </summary>
    Public Function GetByteArrayFromGraphicObjectStyle(ByVal style As IGraphicObjectStyle) As Byte()
        If style Is Nothing Then Return New Byte() {}
        Return System.Text.Encoding.UTF8.GetBytes(GetSemicolonSeparatedTextFromGraphicObjectStyle(style))
    End Function

    Public Function GetGraphicObjectStyleFromByteArray(ByVal byte_array() As Byte) As IGraphicObjectStyle
        If byte_array Is Nothing OrElse byte_array.Length = 0 Then Return Nothing
        Return GetGraphicObjectStyleFromSemicolonSeparatedText(System.Text.Encoding.UTF8.GetString(byte_array))
    End Function

    ''' <summary>
    ''' The feature type first, then (numbers invariant, colours as ARGB) for a point, edge or region
    ''' its mark or line name; pen, and for a point or region diameter; brush; for a text offset X;
    ''' Y; font name; size; bold; italic; underline; strikeout; colour; orientation; alignment; line
    ''' alignment; text. A pen is dash style; width; colour, a brush type; fore colour; back colour;
    ''' hatch style.
    ''' </summary>
    Public Function GetSemicolonSeparatedTextFromGraphicObjectStyle(ByVal style As IGraphicObjectStyle) As String
        Dim v As New List(Of Object)
        v.Add(CInt(style.FeatureType))
        If TypeOf style Is IGraphicObjectTextStyle Then
            With CType(style, IGraphicObjectTextStyle)
                v.AddRange(New Object() {.Offset.X, .Offset.Y, .Font.Name, .Font.Size, .Font.Bold, .Font.Italic, .Font.Underline, .Font.Strikeout, _
                                         .Font.Color.GetColor.ToArgb, .Font.Orientation, CInt(.Font.Alignment), CInt(.Font.LineAlignment), .Text})
            End With
        Else
            If TypeOf style Is IGraphicObjectPointStyle Then
                v.Add(CType(style, IGraphicObjectPointStyle).unEdPointStyle)
            Else
                v.Add(If(TypeOf style Is IGraphicObjectEdgeStyle, CType(style, IGraphicObjectEdgeStyle).unEdEdgeStyle, ""))
            End If
            Dim pen As IPen = If(TypeOf style Is IGraphicObjectRegionStyle, CType(style, IGraphicObjectRegionStyle).Pen, CType(style, IGraphicObjectEdgeStyle).Pen)
            v.AddRange(New Object() {CInt(pen.DashStyle), pen.Width, pen.Color.GetColor.ToArgb})
            If TypeOf style Is IGraphicObjectRegionStyle Then
                With CType(style, IGraphicObjectRegionStyle)
                    v.AddRange(New Object() {.Diameter, CInt(.Brush.Type), .Brush.ForeColor.GetColor.ToArgb, .Brush.BackColor.GetColor.ToArgb, CInt(.Brush.HatchStyle)})
                End With
            End If
        End If
        Return String.Join(";", v.Select(Function(o) Convert.ToString(o, CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Reads the text form; a text without a semicolon is the Base64 of the byte form, as the XML
    ''' project writes byte columns. Text that is no style gives Nothing.
    ''' </summary>
    Public Function GetGraphicObjectStyleFromSemicolonSeparatedText(ByVal text As String) As IGraphicObjectStyle
        Try
            If Not text.Contains(";") Then Return GetGraphicObjectStyleFromByteArray(Convert.FromBase64String(text))
            Dim ic As CultureInfo = CultureInfo.InvariantCulture
            Dim v() As String = text.Split(New Char() {";"c}, 14)
            Dim style As IGraphicObjectStyle = CreateNewGraphicObjectStyle(CType(CInt(v(0)), enumFeatureType))
            If TypeOf style Is IGraphicObjectTextStyle Then
                With CType(style, IGraphicObjectTextStyle)
                    .Offset = New PointF(Single.Parse(v(1), ic), Single.Parse(v(2), ic))
                    Dim f As New Style.clsFont(v(3), Single.Parse(v(4), ic), Color.FromArgb(CInt(v(9))))
                    f.Bold = CBool(v(5)) : f.Italic = CBool(v(6)) : f.Underline = CBool(v(7)) : f.Strikeout = CBool(v(8))
                    f.Orientation = Single.Parse(v(10), ic)
                    f.Alignment = CType(CInt(v(11)), StringAlignment)
                    f.LineAlignment = CType(CInt(v(12)), StringAlignment)
                    .Font = f
                    .Text = v(13)
                End With
            ElseIf style IsNot Nothing Then
                If TypeOf style Is IGraphicObjectPointStyle Then
                    CType(style, IGraphicObjectPointStyle).unEdPointStyle = v(1)
                ElseIf TypeOf style Is IGraphicObjectEdgeStyle Then
                    CType(style, IGraphicObjectEdgeStyle).unEdEdgeStyle = v(1)
                End If
                Dim pen As New Style.clsPen(CType(CInt(v(2)), Drawing2D.DashStyle), Single.Parse(v(3), ic), Color.FromArgb(CInt(v(4))))
                If TypeOf style Is IGraphicObjectRegionStyle Then
                    With CType(style, IGraphicObjectRegionStyle)
                        .Pen = pen
                        .Diameter = Single.Parse(v(5), ic)
                        .Brush = New Style.clsBrush(CType(CInt(v(6)), enumBrushType), Color.FromArgb(CInt(v(7))), Color.FromArgb(CInt(v(8))), CType(CInt(v(9)), Drawing2D.HatchStyle))
                    End With
                Else
                    CType(style, IGraphicObjectEdgeStyle).Pen = pen
                End If
            End If
            Return style
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:GetGraphicObjectStyleFromSemicolonSeparatedText", ex, text, "unEd")
        End Try
        Return Nothing
    End Function
#End Region

#Region "sub-types and data relations"
    ''' <summary>
    ''' The relation of the table's column; an empty structure when there is none.
    ''' </summary>
    Public Function GetDataRelation(ByVal table_name As String, ByVal column_name As String) As structDataRelations
        Dim i As Integer = GetDataRelationIndex(table_name, column_name)
        If i > -1 Then Return objDataRelations(i)
        Return New structDataRelations
    End Function

    ''' <summary>
    ''' One style per row of the related table, in row order, from its STYLE column; a row without
    ''' a style gets the default style of the source table.
    ''' </summary>
    Public Function GetListOfSubTypeStyleDefinitions(ByVal data_relation As structDataRelations) As List(Of IGraphicObjectStyle)
        Dim list As New List(Of IGraphicObjectStyle)
        Try
            Dim src As clsFeatureTable = objTables(data_relation.src_table)
            For Each row As DataRow In objTables(data_relation.rel_table).DataTable.Rows
                Dim s As IGraphicObjectStyle = Nothing
                If row.Table.Columns.Contains("STYLE") AndAlso Not IsDBNull(row("STYLE")) Then s = GetGraphicObjectStyleFromByteArray(CType(row("STYLE"), Byte()))
                If s Is Nothing Then s = clsFeature.GetCopyOfStyle(src.DefaultStyle)
                list.Add(s)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:GetListOfSubTypeStyleDefinitions", ex, data_relation.src_table, "unEd")
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Sub-type code and its name, from the SUB_TYPE relation of the table.
    ''' </summary>
    Public Function GetDictOfSubTypes(ByVal table_name As String) As Dictionary(Of Integer, String)
        Dim dict As New Dictionary(Of Integer, String)
        Dim r As structDataRelations = GetDataRelation(table_name, "SUB_TYPE")
        If String.Equals(r.src_table, table_name) AndAlso objTables.ContainsKey(r.rel_table) Then
            For Each row As DataRow In objTables(r.rel_table).DataTable.Rows
                dict(CInt(row(r.rel_column))) = row(r.show_column).ToString
            Next
        End If
        Return dict
    End Function
#End Region

#Region "connections"
    ''' <summary>
    ''' Rebuilds the inner lists of connected features of every enabled feature of the system
    ''' tables from the connections as they are.
    ''' </summary>
    Public Sub GlobalRefreshOfInnerConnectedFeaturesList_StatusQuo(ByVal frm As unEdMDIForm)
        Try
            For Each t As KeyValuePair(Of String, clsFeatureTable) In objTables
                If IsSystemFeatureTable(t.Key) Then
                    For Each f As IFeature In t.Value.Features
                        If f.Enabled Then DirectCast(f, clsFeature).UpdateListOfConnectedFeatures_ByConnectivityRules(False, False)
                    Next
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:GlobalRefreshOfInnerConnectedFeaturesList_StatusQuo", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Moves the first and last vertex of each enabled line feature onto the point features of its
    ''' From and To connections.
    ''' </summary>
    Public Sub LineFeatureEndPointAdjustmentByConnectedPointFeature(ByVal table As clsFeatureTable, ByVal frm As unEdMDIForm, ByVal selected_only As Boolean)
        Try
            Dim n As Integer = table.Features.Count
            For i As Integer = 0 To n - 1
                Dim f As IFeature = table.Features(i)
                If f.Enabled AndAlso (f.Selected OrElse Not selected_only) AndAlso f.GraphicObject.Vertexes.Count > 1 Then
                    Dim p As IFeature = GetConnectedPointFeature(f.FromConnection)
                    If p IsNot Nothing Then f.GraphicObject.Vertexes(0).Copy(p.GraphicObject.Vertexes(0))
                    p = GetConnectedPointFeature(f.ToConnection)
                    If p IsNot Nothing Then f.GraphicObject.Vertexes(f.GraphicObject.Vertexes.Count - 1).Copy(p.GraphicObject.Vertexes(0))
                    SetValueOfGraphicObjectVertexes(f.GraphicObject.Vertexes, f, True)
                End If
                frm.progress.Value = CInt(100 * (i + 1) / n)
            Next
            table.ExtendsRefresh()
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:LineFeatureEndPointAdjustmentByConnectedPointFeature", ex, table.Name, "unEd")
        End Try
    End Sub

    Private Function GetConnectedPointFeature(ByVal c As IFeatureConnection) As IFeature
        If c Is Nothing OrElse Not c.IsValid OrElse Not objTables.ContainsKey(c.FeatureTable) Then Return Nothing
        If objTables(c.FeatureTable).FeatureType <> enumFeatureType.Point Then Return Nothing
        Dim p As IFeature = objTables(c.FeatureTable).Feature(c.FeatureID)
        If p Is Nothing OrElse p.GraphicObject.Vertexes.Count = 0 Then Return Nothing
        Return p
    End Function

    ''' <summary>
    ''' The enabled edge features whose From or To connection is this point feature.
    ''' </summary>
    Public Function GetListOfEdgeFeaturesConnectedToPointFeature(ByVal point_feature As IFeature) As List(Of IFeature)
        Dim list As New List(Of IFeature)
        For Each t As clsFeatureTable In objTables.Values
            If t.FeatureType = enumFeatureType.Edge Then
                For Each f As IFeature In t.Features
                    If f.Enabled AndAlso (IsConnectionTo(f.FromConnection, point_feature) OrElse IsConnectionTo(f.ToConnection, point_feature)) Then list.Add(f)
                Next
            End If
        Next
        Return list
    End Function

    Private Function IsConnectionTo(ByVal c As IFeatureConnection, ByVal f As IFeature) As Boolean
        Return c IsNot Nothing AndAlso c.IsValid AndAlso String.Equals(c.FeatureTable, f.Parent.Name) AndAlso String.Equals(c.FeatureID, f.sellaTiaID)
    End Function

    ''' <summary>
    ''' True when a plug-in edits features of the table in its own dialogue.
    ''' </summary>
    Public Function CanBeEditedByDialogueInPlugin(ByVal f As IFeature) As Boolean
        For Each p As IPlugin In ListOfPlugins
            If p.RunFunction("CanBeEditedByDialogue", New Object() {f.Parent.Name}) Then Return True
        Next
        Return False
    End Function
#End Region

#Region "data transfer and attribute synchronization"
    ''' <summary>
    ''' Creates a feature of the target table for each enabled (or selected) feature of the source
    ''' table, with a copy of its geometry. Each target column gets its fixed value, else the source
    ''' value translated by its CASE list (a value no case names is left out), else the source value.
    ''' </summary>
    Public Sub CreateFeatureFromTableRecords(ByVal target_table As String, ByVal source_table As String, _
                                             ByVal target_columns As List(Of String), ByVal source_columns As List(Of String), _
                                             ByVal case_list As List(Of List(Of structCase)), ByVal value_list As List(Of Object), _
                                             ByVal selected_only As Boolean, ByVal frm As unEdMDIForm)
        Try
            Dim target As clsFeatureTable = objTables(target_table)
            Dim sources As List(Of IFeature) = objTables(source_table).Features.FindAll(Function(s) s.Enabled AndAlso (s.Selected OrElse Not selected_only))
            For i As Integer = 0 To sources.Count - 1
                Dim go As New clsGraphicObject(sources(i).GraphicObject.Type)
                go.Copy(sources(i).GraphicObject)
                Dim f As IFeature = New clsFeature(go)
                target.FeatureAdd(f)
                For c As Integer = 0 To target_columns.Count - 1
                    Dim value As Object = value_list(c)
                    If value Is Nothing Then
                        value = sources(i).DataRow(source_columns(c))
                        If case_list IsNot Nothing AndAlso case_list(c).Count > 0 Then
                            Dim s As String = value.ToString
                            value = Nothing
                            For Each sc As structCase In case_list(c)
                                If String.Equals(sc.SourceValue, s) Then value = sc.TargetValue
                            Next
                        End If
                    End If
                    If value IsNot Nothing Then f.DataRow(target_columns(c)) = value
                Next
                frm.progress.Value = CInt(100 * (i + 1) / sources.Count)
            Next
            target.ExtendsRefresh()
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:CreateFeatureFromTableRecords", ex, target_table, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Runs each table of a data transfer file; a table's selection clause selects the source
    ''' features that are transferred.
    ''' </summary>
    Public Sub DataTransferByFile(ByVal file_name As String, ByVal frm As unEdMDIForm)
        Dim xmlDoc As Xml.XmlDocument = Nothing
        Dim tables As Xml.XmlNodeList = Nothing
        If Not LoadDataTransferFile(file_name, xmlDoc, tables) Then Exit Sub
        For Each node As Xml.XmlNode In tables
            Dim target As String = "", source As String = "", selection As String = ""
            Dim target_columns As List(Of String) = Nothing, source_columns As List(Of String) = Nothing
            Dim case_list As List(Of List(Of structCase)) = Nothing
            Dim value_list As List(Of Object) = Nothing
            LoadTableOfDataTransferFile(node, target, source, selection, target_columns, source_columns, case_list, value_list)
            If target_columns IsNot Nothing AndAlso objTables.ContainsKey(target) AndAlso objTables.ContainsKey(source) Then
                If selection.Length > 0 Then
                    objTables(source).SetSelectedAllFeatures(False)
                    For Each f As IFeature In objTables(source).SelectFeatures(selection)
                        f.Selected = True
                    Next
                End If
                CreateFeatureFromTableRecords(target, source, target_columns, source_columns, case_list, value_list, selection.Length > 0, frm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs each block of an attribute synchronization file; a dataset of type 0 is the project.
    ''' </summary>
    Public Sub AttributeSynchronizationByFile(ByVal file_name As String, ByVal frm As unEdMDIForm)
        Dim source_con As OleDbConnection = Nothing, target_con As OleDbConnection = Nothing
        Dim source_tables As List(Of String) = Nothing, target_tables As List(Of String) = Nothing
        Dim source_joins As List(Of String) = Nothing, target_joins As List(Of String) = Nothing
        Dim is_join_string As List(Of Boolean) = Nothing
        Dim source_columns As List(Of List(Of String)) = Nothing, target_columns As List(Of List(Of String)) = Nothing
        Dim is_column_string As List(Of List(Of Boolean)) = Nothing
        If Not LoadDataSynchronizationFile(file_name, source_con, target_con, source_tables, target_tables, source_joins, target_joins, is_join_string, _
                                           source_columns, target_columns, is_column_string) Then Exit Sub
        For i As Integer = 0 To source_tables.Count - 1
            If target_con IsNot Nothing Then
                SynchronizeAttributesOfExternalDataSource(source_tables(i), target_con, target_tables(i), source_joins(i), target_joins(i), is_join_string(i), _
                                                          False, source_columns(i), target_columns(i), is_column_string(i), frm)
            Else
                SynchronizeAttributesOfLocalDataSource(source_con, source_tables(i), target_tables(i), source_joins(i), target_joins(i), is_join_string(i), _
                                                       False, source_columns(i), target_columns(i), is_column_string(i), frm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the columns of the project's source table into the matching rows (by the join
    ''' columns) of the table of the external dataset.
    ''' </summary>
    Public Sub SynchronizeAttributesOfExternalDataSource(ByVal source_table As String, ByVal dbCon As OleDbConnection, ByVal target_table As String, _
                                                         ByVal source_join As String, ByVal target_join As String, ByVal is_join_string As Boolean, _
                                                         ByVal selected_only As Boolean, ByVal source_columns As List(Of String), ByVal target_columns As List(Of String), _
                                                         ByVal is_column_string As List(Of Boolean), ByVal frm As unEdMDIForm)
        Try
            Dim rows() As DataRow = objTables(source_table).DataTable.Select(If(selected_only, "ENABLED=True AND SELECTED=True", "ENABLED=True"))
            Dim sql As String = String.Format("UPDATE [{0}] SET {1} WHERE [{2}]=?", target_table, String.Join(", ", target_columns.Select(Function(c) "[" & c & "]=?")), target_join)
            Using cmd As New OleDbCommand(sql, dbCon)
                For r As Integer = 0 To rows.Length - 1
                    cmd.Parameters.Clear()
                    For c As Integer = 0 To source_columns.Count - 1
                        cmd.Parameters.AddWithValue("?", If(is_column_string(c), rows(r)(source_columns(c)).ToString, rows(r)(source_columns(c))))
                    Next
                    cmd.Parameters.AddWithValue("?", If(is_join_string, rows(r)(source_join).ToString, rows(r)(source_join)))
                    cmd.ExecuteNonQuery()
                    frm.progress.Value = CInt(100 * (r + 1) / rows.Length)
                Next
            End Using
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:SynchronizeAttributesOfExternalDataSource", ex, target_table, "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the columns of the source table (of the external dataset, or of the project when there
    ''' is no connection) into the matching rows (by the join columns) of the project's target table.
    ''' </summary>
    Public Sub SynchronizeAttributesOfLocalDataSource(ByVal dbCon As OleDbConnection, ByVal source_table As String, ByVal target_table As String, _
                                                      ByVal source_join As String, ByVal target_join As String, ByVal is_join_string As Boolean, _
                                                      ByVal selected_only As Boolean, ByVal source_columns As List(Of String), ByVal target_columns As List(Of String), _
                                                      ByVal is_column_string As List(Of Boolean), ByVal frm As unEdMDIForm)
        Try
            Dim source As DataTable
            If dbCon Is Nothing Then
                source = objTables(source_table).DataTable
            Else
                source = New DataTable
                Using da As New OleDbDataAdapter("SELECT * FROM [" & source_table & "]", dbCon)
                    da.Fill(source)
                End Using
            End If
            Dim rows() As DataRow = objTables(target_table).DataTable.Select(If(selected_only, "ENABLED=True AND SELECTED=True", "ENABLED=True"))
            For r As Integer = 0 To rows.Length - 1
                Dim key As String = rows(r)(target_join).ToString
                Dim found() As DataRow = source.Select(If(is_join_string, String.Format("[{0}]='{1}'", source_join, key.Replace("'", "''")), String.Format("[{0}]={1}", source_join, key)))
                If found.Length > 0 Then
                    For c As Integer = 0 To source_columns.Count - 1
                        rows(r)(target_columns(c)) = If(is_column_string(c), found(0)(source_columns(c)).ToString, found(0)(source_columns(c)))
                    Next
                End If
                frm.progress.Value = CInt(100 * (r + 1) / rows.Length)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFeatures:SynchronizeAttributesOfLocalDataSource", ex, target_table, "unEd")
        End Try
    End Sub
#End Region

End Module
