' Reads and writes the editor's XML files: the project structure file, column definitions, data
' transfer, data synchronization, thematic maps and the EPSG name list. LoadFeatureStructureFile
' reads sections in a fixed order into shared collections such as objTables. table_list must come
' before tables because it decides which tables get rows. SaveDataStructureFile writes the same
' sections from those collections, except default_view. In update mode the loaders merge: file
' entries come first, and older ones are kept only when their key is new. Most methods catch their
' own exceptions, report them to GlobalWriteError and return partial results.
Imports System.Text
Imports System.Xml
Imports sellaTia.TypeLib
Imports sellaTia.Style
Module unEdDataXML
    ''' <summary>
    ''' Loads project from .unedstruct file
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <param name="boolSetAsProject">if is set as project</param>
    ''' <remarks></remarks>
    Public Sub LoadFeatureStructureFile(ByVal strFileName As String, Optional ByVal boolSetAsProject As Boolean = True, Optional ByVal boolUpdateStructure As Boolean = False)
        ' Loads the structure file in stages. Each stage is guarded by a check on its section, so
        ' any section may be absent. boolSetAsProject decides whether the file also becomes the
        ' current project: its name, ProjectInfo and default view. boolUpdateStructure makes every
        ' stage merge into the loaded objects instead of starting from empty ones. An exception
        ' anywhere ends the load at that point, keeps whatever was already applied, and is
        ' reported with the file name.
        Try
            ' The main MDI form is looked up by name. If it is not open, frmMDI is Nothing and the
            ' status update below throws, so the catch ends the call before the file is touched.
            Dim frmMDI As unEdMDIForm = My.Application.OpenForms("unEdMDIForm")
            frmMDI.status.Text = UpdateLanguageOfItem("status.loading_data_from_struct_file")
            frmMDI.StatusStrip.Refresh()
            ' A missing file is not reported. The call simply ends, with the loading text left in
            ' the status bar.
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                ' The root name is compared case-sensitively. The check runs before ProjectName,
                ' ProjectInfo or any collection is changed, so a rejected file leaves the current
                ' project untouched.
                If Not String.Equals(root.Name, "unEdFeatureStructure") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_unEdFeatureStructure_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Sub
                End If
                ' ProjectName is set before anything else is read. SaveDataStructureFile later
                ' writes to this path, so a load that fails halfway still directs later saves at
                ' the new file.
                If boolSetAsProject Then ApplicationInfo.ProjectName = strFileName
                ' Outside update mode the current project is emptied once the file is read as a
                ' structure file. In update mode every section below merges into the objects
                ' already loaded.
                If Not boolUpdateStructure Then NullProjectObjects()
                ' When the file has no settings element, sPI stays a default structure and is
                ' never assigned, so ProjectInfo keeps its previous value.
                Dim sPI As New structProjectInfo
                Dim subRoot As XmlNode = root.SelectSingleNode("settings")
                If subRoot IsNot Nothing Then
                    sPI = LoadSettings(subRoot)
                    If boolUpdateStructure Then
                        ' In update mode the file's settings replace ProjectInfo only when the
                        ' current Version compares lower than the file's. An older or equal file
                        ' leaves the project's settings as they are.
                        If ProjectInfo.Version < sPI.Version Then
                            ProjectInfo = sPI
                        End If
                    ElseIf boolSetAsProject Then
                        ProjectInfo = sPI
                    End If
                End If
                ' LoadListOfTables fills this list with the names of the tables that this file
                ' creates. LoadFeatureTable loads data rows fully only for those names. Tables
                ' that already existed get their columns merged, and get rows only in update mode.
                Dim listOfTablesToBeCreated As New List(Of String)
                subRoot = root.SelectSingleNode("dataset_list")
                If subRoot IsNot Nothing Then LoadListOfDatasets(subRoot, boolUpdateStructure)
                subRoot = root.SelectSingleNode("table_list")
                ' table_list has to be read before tables. It creates the clsFeatureTable objects
                ' that LoadFeatureTable looks up, and it fills listOfTablesToBeCreated, which
                ' decides how rows are loaded.
                If subRoot IsNot Nothing Then LoadListOfTables(subRoot, listOfTablesToBeCreated)
                subRoot = root.SelectSingleNode("tables")
                If subRoot IsNot Nothing AndAlso subRoot.HasChildNodes Then
                    ' Each child of tables is named after its table, as CreateTablesElement writes
                    ' it. Children whose name is not a key of objTables are ignored inside
                    ' LoadFeatureTable, and that includes comment or text nodes.
                    For i = 0 To subRoot.ChildNodes.Count - 1
                        LoadFeatureTable(subRoot.ChildNodes.Item(i), listOfTablesToBeCreated.Contains(subRoot.ChildNodes.Item(i).Name), boolUpdateStructure)
                    Next
                End If
                subRoot = root.SelectSingleNode("data_relation")
                ' Relations, label definitions and connectivity rules are independent lists. Each
                ' loader merges in update mode; otherwise it only adds entries whose key is not
                ' present yet.
                If subRoot IsNot Nothing Then LoadListOfDataRelations(subRoot, boolUpdateStructure)
                subRoot = root.SelectSingleNode("labels_def")
                If subRoot IsNot Nothing Then LoadListOfLabelDefinitions(subRoot, boolUpdateStructure)
                subRoot = root.SelectSingleNode("connectivity_rules")
                If subRoot IsNot Nothing Then LoadListOfConnectivityRules(subRoot, boolUpdateStructure)
                ' The default view is restored only when the file becomes the project.
                ' SaveDataStructureFile writes no default_view element, so a file saved by this
                ' module has none.
                If boolSetAsProject Then
                    subRoot = root.SelectSingleNode("default_view")
                    If subRoot IsNot Nothing Then LoadDefaultView(subRoot)
                End If
                ' Runs after every table and row has been loaded, so RefreshSubTypeStyles sees
                ' complete data. It is called only for tables that IsSystemFeatureTable accepts.
                If objTables.Count > 0 Then
                    For Each kvp As KeyValuePair(Of String, clsFeatureTable) In objTables
                        If IsSystemFeatureTable(kvp.Key) Then objTables(kvp.Key).RefreshSubTypeStyles()
                    Next
                End If
            End If
        Catch ex As Exception
            ' The file name is passed along so the report identifies which structure file failed.
            GlobalWriteError("unEdDataXML:LoadFeatureStructureFile", ex, strFileName, "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads settings from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadSettings(root As XmlNode) As structProjectInfo
        ' Reads three attributes of the settings element. GetElementAttributeValue returns an
        ' empty string for a missing one, and that string is assigned as it is. If any assignment
        ' throws, the fields set before it are kept and the structure is still returned.
        Dim sPI As New structProjectInfo
        Try
            sPI.Version = GetElementAttributeValue(root, "version")
            sPI.Model = GetElementAttributeValue(root, "model")
            sPI.Application = GetElementAttributeValue(root, "name")
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadSettings", ex, "", "unEd")
        End Try
        Return sPI
    End Function
    ''' <summary>
    ''' Loads list of datasets from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadListOfDatasets(root As XmlNode, boolUpdateStructure As Boolean)
        Try
            ' In update mode the current datasets are copied aside and the list is cleared. The
            ' rebuilt list then holds system datasets first, then the file's items, then earlier
            ' entries whose names the file did not contain.
            Dim copyOfDS() As structDatasets = Nothing
            If boolUpdateStructure Then
                copyOfDS = objDataSets.ToArray()
                objDataSets.Clear()
            End If
            Dim sDS As structDatasets
            ' System datasets come first. Each takes the localized text for names plus its name as
            ' description, has no parent and starts collapsed. Because they are already present, a
            ' file item with the same name is skipped. So the system entries that
            ' SaveDataStructureFile writes out are not duplicated on reload, and their saved
            ' descriptions are replaced by the localized ones.
            For i = 0 To unEdSystemDataSets.Length - 1
                sDS.name = unEdSystemDataSets(i)
                sDS.description = UpdateLanguageOfItem("names." + unEdSystemDataSets(i))
                sDS.parent = ""
                sDS.expanded = False
                objDataSets.Add(sDS)
            Next
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                ' count becomes the last index here, so the For loop runs exactly nodeList.Count
                ' times.
                count -= 1
                Dim strValue As String
                For i = 0 To count
                    sDS.name = GetElementAttributeValue(nodeList.Item(i), "name")
                    sDS.parent = GetElementAttributeValue(nodeList.Item(i), "parent")
                    sDS.description = GetElementAttributeValue(nodeList.Item(i), "description")
                    ' sDS is reused across items. name, parent and description are set for each
                    ' item, but expanded only when the attribute is present. An item without it
                    ' therefore keeps the value left by the item before it; for the first file
                    ' item that is False.
                    strValue = GetElementAttributeValue(nodeList.Item(i), "expanded")
                    ' CBool accepts the True/False text that CreateDatasetListElement writes. Text
                    ' it cannot convert throws, and the catch then skips the remaining items and
                    ' the restore of the copied entries.
                    If strValue.Length > 0 Then sDS.expanded = CBool(strValue)
                    ' Names stay unique in the list. A later item whose name is already present,
                    ' including a system name, is dropped, and the first occurrence wins.
                    If Not IsDatasetsInList(sDS) Then
                        objDataSets.Add(sDS)
                    End If
                Next
            End If
            ' Restores earlier datasets that the file did not define. Example: current list [S, A,
            ' B] with system [S] and file items [B, C] gives [S, B, C, A]. B takes the file's
            ' parent, description and expanded values.
            If boolUpdateStructure AndAlso copyOfDS IsNot Nothing AndAlso copyOfDS.Length > 0 Then
                For i = 0 To copyOfDS.Length - 1
                    If Not IsDatasetsInList(copyOfDS(i)) Then objDataSets.Add(copyOfDS(i))
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadListOfDatasets", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Check if Datasets exist in Datasets list.
    ''' </summary>
    ''' <param name="sDS">Datasets structure to check</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Private Function IsDatasetsInList(sDS As structDatasets) As Boolean
        ' Matches on name only, case-sensitively, unlike the relation, label and rule checks,
        ' which compare lower-cased strings. The query scans the whole list on each call.
        Dim query = From s As structDatasets In objDataSets.AsEnumerable Where String.Equals(s.name, sDS.name) Select s
        If query.Count > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Loads list of tables from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadListOfTables(root As XmlNode, ByRef ListOfTablesToBeCreated As List(Of String))
        ' Creates a clsFeatureTable for each item whose name is not yet a key of objTables, and
        ' records that name in ListOfTablesToBeCreated. Items naming an existing table are skipped
        ' entirely, in update mode too, so their dataset, source, description and style in the
        ' file are not applied.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                Dim strName As String
                Dim strDataSet As String
                Dim strASourceType As String
                Dim featureType As enumFeatureType
                Dim strFeatureTypeAttribute As String
                Dim objItem As clsFeatureTable
                Dim defaultStyleByteArray() As Byte
                ' Starts as an empty array and is replaced by each decoded style. It is read only
                ' right after being decoded.
                defaultStyleByteArray = New Byte() {}

                count -= 1
                For i = 0 To count
                    strName = GetElementAttributeValue(nodeList.Item(i), "name")
                    If objTables.ContainsKey(strName) = False Then
                        ' The name is recorded before the table is created. If creation or a later
                        ' attribute throws, the catch ends the loop with this name already in the
                        ' list.
                        ListOfTablesToBeCreated.Add(strName)
                        strDataSet = GetElementAttributeValue(nodeList.Item(i), "dataset")
                        ' A table without a dataset attribute is placed in the dataset named
                        ' unassigned.
                        If strDataSet.Length < 1 Then strDataSet = "unassigned"
                        featureType = enumFeatureType.ftNonSpatial
                        strFeatureTypeAttribute = GetElementAttributeValue(nodeList.Item(i), "feature_type")
                        ' feature_type holds the integer value of enumFeatureType, as
                        ' CreateTableListElement writes it. A missing value means ftNonSpatial;
                        ' non-numeric text makes CInt throw, which ends the loop.
                        If strFeatureTypeAttribute.Length > 0 Then featureType = CInt(strFeatureTypeAttribute)
                        CreateNewTable(strName, strDataSet, featureType, "")
                        ' The lookup relies on CreateNewTable having registered the table in
                        ' objTables under strName.
                        objItem = objTables(strName)
                        strASourceType = GetElementAttributeValue(nodeList.Item(i), "source_type")
                        ' The three source attributes overwrite only when present and non-empty.
                        ' Otherwise the values that CreateNewTable set remain.
                        If strASourceType.Length > 0 Then objItem.DataSourceType = CInt(strASourceType)
                        strASourceType = GetElementAttributeValue(nodeList.Item(i), "source_name")
                        If strASourceType.Length > 0 Then objItem.DataSourceName = strASourceType
                        strASourceType = GetElementAttributeValue(nodeList.Item(i), "source_reference")
                        If strASourceType.Length > 0 Then objItem.DataSourceReference = strASourceType
                        objItem.Description = GetElementAttributeValue(nodeList.Item(i), "description")
                        ' An empty description falls back to the table name, so no table created
                        ' here is left without a description.
                        If objItem.Description.Length < 1 Then objItem.Description = objItem.Name
                        ' Only spatial tables take a style. It is Base64 text of the byte array
                        ' that GetByteArrayFromGraphicObjectStyle produced on save. Invalid Base64
                        ' makes Convert.FromBase64String throw a FormatException, which ends the
                        ' loop with this table created but without that style.
                        If objItem.FeatureType <> enumFeatureType.ftNonSpatial Then
                            strASourceType = GetElementAttributeValue(nodeList.Item(i), "style")
                            If strASourceType.Length > 0 Then
                                defaultStyleByteArray = Convert.FromBase64String(strASourceType)
                                objItem.DefaultStyle = GetGraphicObjectStyleFromByteArray(defaultStyleByteArray)
                            End If
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            ' Tables created before a failure stay in objTables and in the list, so the tables
            ' stage still treats them as new.
            GlobalWriteError("unEdDataXML:LoadListOfTables", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads feature table from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="boolFullTable">True - create columns and load data; False - create only columns</param>
    ''' <remarks></remarks>
    Private Sub LoadFeatureTable(root As XmlNode, boolFullTable As Boolean, boolUpdateStructure As Boolean)
        ' Applies one child of the tables element to the table of the same name. Columns are
        ' always merged. How rows are handled depends on the flags: a table created by this load
        ' takes all rows as new, an existing table in update mode merges them, and an existing
        ' table otherwise ignores the data element.
        Try
            If objTables.ContainsKey(root.Name) Then
                Dim objTable As clsFeatureTable = objTables.Item(root.Name)
                ' datOT is the table's own DataTable, so columns and rows are changed in place.
                ' SetDataTable below receives that same instance back.
                Dim datOT As DataTable = objTable.DataTable
                Dim subRoot As XmlNode
                subRoot = root.SelectSingleNode("columns")
                If subRoot IsNot Nothing Then
                    LoadFeatureDataTableColumns(subRoot, datOT, boolUpdateStructure)
                End If
                If boolFullTable Then
                    subRoot = root.SelectSingleNode("data")
                    ' Rows are appended without a duplicate check, because the table was created
                    ' by this load.
                    If Not IsNothing(subRoot) Then LoadFeatureDataTableRows(subRoot, datOT)
                Else
                    If boolUpdateStructure Then
                        subRoot = root.SelectSingleNode("data")
                        ' New rows get OBJECTID values counting up from the value GetNextObjectID
                        ' returns when this call starts.
                        If Not IsNothing(subRoot) Then UpdateFeatureDataTableRows(subRoot, objTable.GetNextObjectID(), datOT)
                    End If
                End If
                ' Called for every existing table named in the file, whether or not any column or
                ' row changed.
                objTable.SetDataTable(datOT)
                If boolFullTable Then
                    ' Graphics are rebuilt from rows only for tables created by this load. Tables
                    ' merged in update mode keep their graphics as they were.
                    objTable.RegenerateGraphicsFromDataTable()
                    Dim defaultStyle As IGraphicObjectStyle = Nothing
                    Select Case objTable.FeatureType
                        Case enumFeatureType.point
                            defaultStyle = New clsGraphicObjectPointStyle
                        Case enumFeatureType.edge
                            defaultStyle = New clsGraphicObjectEdgeStyle
                        Case enumFeatureType.region
                            defaultStyle = New clsGraphicObjectRegionStyle
                        Case enumFeatureType.enumText
                            defaultStyle = New clsGraphicObjectTextStyle
                        Case Else
                            defaultStyle = Nothing
                    End Select
                    ' A newly created table without a style from table_list gets a fresh style
                    ' for its feature type. Feature types other than point, edge, region and text
                    ' get Nothing.
                    If objTable.DefaultStyle Is Nothing Then objTable.DefaultStyle = defaultStyle
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadFeatureTable", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads data table columns from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="dt"></param>
    ''' <remarks></remarks>
    Private Sub LoadFeatureDataTableColumns(root As XmlNode, ByRef dt As DataTable, Optional ByVal boolUpdateStructure As Boolean = False)
        ' Merges the item elements of a columns element into dt. A column whose name exists is
        ' updated in place; otherwise a new DataColumn is built and appended.
        ' LoadStructureDefinitionFile also calls this with a fresh DataTable. An exception outside
        ' the two inner Try blocks ends the loop and keeps the columns already processed.
        Try
            Dim strValue As String
            Dim column As DataColumn
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                Dim addColumn As Boolean = False
                count -= 1
                ' Outside update mode the key is dropped first, because a column that is part of
                ' the primary key cannot have Unique set to False. The key is rebuilt below from
                ' the primary_key attributes. In update mode the key stays, and such a change
                ' fails inside the inner Try.
                If Not boolUpdateStructure Then dt.PrimaryKey = Nothing
                For i = 0 To count
                    Dim columnname As String = GetElementAttributeValue(nodeList.Item(i), "name")
                    ' DataColumnCollection matches names without regard to case when there is no
                    ' exact match. An existing column Name is therefore reused for an item called
                    ' NAME, and the assignment below renames it to the file's spelling.
                    If Not dt.Columns.Contains(columnname) Then
                        column = New DataColumn()
                        addColumn = True
                    Else
                        column = dt.Columns(columnname)
                        addColumn = False
                    End If

                    With column
                        .ColumnName = columnname
                        strValue = GetElementAttributeValue(nodeList.Item(i), "description")
                        If strValue.Length > 0 Then
                            .Caption = strValue
                        Else
                            ' An empty description makes the caption equal to the column name.
                            .Caption = .ColumnName
                        End If

                        strValue = GetElementAttributeValue(nodeList.Item(i), "data_type")
                        'check if table has rows, adding datarows will deny changing of column type
                        If dt.Rows.Count < 1 OrElse addColumn Then
                            ' Type.GetType resolves the framework type names that
                            ' CreateTableColumnElement writes from DataType.FullName, such as
                            ' System.Int32, and returns Nothing for a name it cannot resolve.
                            ' MaxLength is set only together with the type, so an existing column
                            ' that already holds rows keeps both.
                            .DataType = Type.GetType(strValue)
                            If String.Equals(strValue, "System.String") Then
                                strValue = GetElementAttributeValue(nodeList.Item(i), "max_length")
                                ' A missing or non-numeric max_length becomes 250. For example,
                                ' max_length abc gives MaxLength 250, while 40 gives 40.
                                If strValue.Length < 1 OrElse Not IsNumeric(strValue) Then strValue = "250"
                                .MaxLength = strValue
                            End If
                        End If

                        ' The default is parsed for the column's type as it stands after the step
                        ' above. Single and Double go through StringToNumber before conversion.
                        ' Types not listed, such as Char or Byte[], never get a default from the
                        ' file. A missing attribute leaves an existing default unchanged, and text
                        ' the conversion rejects throws and ends the whole loop.
                        strValue = GetElementAttributeValue(nodeList.Item(i), "default_value")
                        If strValue.Length > 0 Then
                            Select Case .DataType
                                Case GetType(String)
                                    .DefaultValue = strValue
                                Case GetType(Short)
                                    .DefaultValue = CShort(strValue)
                                Case GetType(Integer)
                                    .DefaultValue = CInt(strValue)
                                Case GetType(Long)
                                    .DefaultValue = CLng(strValue)
                                Case GetType(Single)
                                    .DefaultValue = CSng(StringToNumber(strValue))
                                Case GetType(Double)
                                    .DefaultValue = CDbl(StringToNumber(strValue))
                                Case GetType(DateTime)
                                    .DefaultValue = CDate(strValue)
                                Case GetType(Boolean)
                                    .DefaultValue = CBool(strValue)
                                Case GetType(Byte)
                                    .DefaultValue = CByte(strValue)
                                Case Else
                                    ' do not load default value
                            End Select
                        End If

                        strValue = GetElementAttributeValue(nodeList.Item(i), "unique")
                        ' The inner Try swallows a refused change, such as Unique True while rows
                        ' hold duplicates, or Unique False on a key column in update mode. The
                        ' column then keeps its previous setting and the loop goes on.
                        Try
                            If strValue.Length > 0 Then
                                .Unique = CBool(strValue)
                            Else
                                .Unique = False
                            End If
                        Catch ex As Exception
                        End Try


                        strValue = GetElementAttributeValue(nodeList.Item(i), "auto_increment")
                        ' Any non-empty value sets AutoIncrement from CBool and resets seed and
                        ' step to 1, even when the value is False. A missing attribute turns
                        ' auto-increment off.
                        If strValue.Length > 0 Then
                            .AutoIncrement = CBool(strValue)
                            .AutoIncrementSeed = 1
                            .AutoIncrementStep = 1
                        Else
                            .AutoIncrement = False
                        End If

                        'type Single and Double - desimals
                        If .DataType Is GetType(Single) OrElse .DataType Is GetType(Double) Then
                            ' The decimals extended property gets 3 only when absent, and the
                            ' attribute then overwrites it. Example: a new Double column without
                            ' decimals gets 3, a later load with decimals 5 makes it 5, and a load
                            ' after that without the attribute keeps 5.
                            If Not .ExtendedProperties.ContainsKey("decimals") Then .ExtendedProperties.Add("decimals", 3)
                            strValue = GetElementAttributeValue(nodeList.Item(i), "decimals")
                            If strValue.Length > 0 Then .ExtendedProperties("decimals") = Convert.ToInt32(strValue)
                        End If

                    End With
                    ' Reached only for columns built in this pass. After Add, every existing row
                    ' is given the column's default explicitly, which is DBNull when the file gave
                    ' none.
                    If Not dt.Columns.Contains(columnname) Then
                        dt.Columns.Add(column)
                        Dim rowCount As Integer = dt.Rows.Count
                        If rowCount > 0 Then
                            rowCount -= 1
                            For counter = 0 To rowCount
                                dt.Rows(counter)(columnname) = column.DefaultValue
                            Next
                        End If
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "primary_key")
                    ' Each primary_key column replaces the whole key with itself alone, so when
                    ' several items are marked, the last one accepted wins. Example: A and B both
                    ' marked gives the key [B]. A refusal, such as duplicate or null values in the
                    ' rows, is swallowed, and the key stays as it was before this item.
                    If strValue.Length > 0 AndAlso CBool(strValue) Then
                        Dim dcPK(0) As DataColumn
                        dcPK(0) = column
                        Try
                            dt.PrimaryKey = dcPK
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If
        Catch ex As Exception
            ' The table name identifies the failing table in the report.
            GlobalWriteError("unEdDataXML:LoadFeatureDataTableColumns", ex, dt.TableName, "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads data table rows from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="dt"></param>
    ''' <remarks></remarks>
    Private Sub LoadFeatureDataTableRows(root As XmlNode, ByRef dt As DataTable)
        ' Appends one new row per item. Attributes are looked up by column name, so attributes
        ' that name no column are ignored. Missing or empty ones leave the cell at what NewRow
        ' gave it: the column default, an auto-increment value or DBNull. Example: a cell saved as
        ' empty in a column whose default is 0 comes back as 0.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                count -= 1
                Dim strValue As String
                For i = 0 To count
                    Dim newDatarow As DataRow = dt.NewRow
                    For j = 0 To dt.Columns.Count - 1
                        strValue = GetElementAttributeValue(nodeList.Item(i), dt.Columns(j).ColumnName)
                        If strValue.Length > 0 Then
                            ' STYLE cells are read as semicolon-separated style text and stored as
                            ' the byte array of the parsed style. When parsing yields Nothing, the
                            ' cell keeps its NewRow value.
                            If String.Equals(dt.Columns(j).ColumnName, "STYLE") Then
                                'feature style
                                Dim defaultStyle As IGraphicObjectStyle = GetGraphicObjectStyleFromSemicolonSeparatedText(strValue)
                                If defaultStyle IsNot Nothing Then
                                    newDatarow(j) = GetByteArrayFromGraphicObjectStyle(defaultStyle)
                                End If
                            Else
                                ' newDatarow(j) is an indexed property passed ByRef, so Visual
                                ' Basic copies it into a temporary and writes the temporary back
                                ' to the row after the call. That write-back is how the converted
                                ' value reaches the cell. If the conversion fails inside
                                ' SetValueToDataRowItem, the unchanged value is written back.
                                SetValueToDataRowItem(strValue, dt.Columns(j).DataType.FullName, newDatarow(j))
                            End If
                        End If
                    Next
                    ' Rows.Add enforces the table's constraints. A duplicate key or unique value
                    ' throws, and the catch stops at that item, leaving the rows added before it.
                    dt.Rows.Add(newDatarow)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadFeatureDataTableRows", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads data table rows from XML stream and updates dt table
    ''' </summary>
    ''' <param name="root">XML root</param>
    ''' <param name="NextObjectId">next free objectid</param>
    ''' <param name="dt">data table</param>
    ''' <remarks></remarks>
    Private Sub UpdateFeatureDataTableRows(root As XmlNode, NextObjectId As Integer, ByRef dt As DataTable)
        ' Merges file rows into a table that already has rows. With a single-column primary key,
        ' items are matched on that key and matching rows may be overwritten. Without one, an item
        ' is added only when no existing row equals it on every attribute it carries. Appended
        ' rows take OBJECTID values counting up from NextObjectId.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                count -= 1
                Dim colcount = dt.Columns.Count - 1
                Dim getDTData() As DataRow = Nothing
                Dim strValue As String = String.Empty
                Dim pk As String = String.Empty 'primary key column
                ' A composite key leaves pk empty, just as having no key does, so such tables use
                ' the attribute-match branch.
                If dt.PrimaryKey IsNot Nothing AndAlso dt.PrimaryKey.Length = 1 Then pk = dt.PrimaryKey(0).ColumnName
                If pk.Length > 0 Then
                    Dim selection = String.Empty
                    For i = 0 To count
                        strValue = GetElementAttributeValue(nodeList.Item(i), pk)
                        ' An item with no value for the key column is skipped; it is neither
                        ' matched nor added.
                        If strValue.Length > 0 Then
                            If dt.Columns(pk).DataType Is GetType(String) Then
                                ' String keys are quoted, and embedded single quotes are doubled,
                                ' as the DataTable filter syntax requires. Example: O'Hara on
                                ' column NAME gives NAME='O''Hara'. Other types are inserted as
                                ' written, for example ID=17.
                                selection = String.Format("{0}='{1}'", pk, strValue.Replace("'", "''"))
                            Else
                                selection = String.Format("{0}={1}", pk, strValue)
                            End If
                            getDTData = dt.Select(selection)
                            ' With a one-column key, Select returns at most one row, so the else
                            ' branch handles an item that is not in the table yet.
                            If getDTData IsNot Nothing AndAlso getDTData.Length = 1 Then
                                ' Existing rows are overwritten only when
                                ' bRewriteDefaultAttributesWhenLoadingProject is set; otherwise
                                ' the file's values for known keys are ignored. The key column
                                ' itself is never rewritten, and empty attributes leave the
                                ' current cell as it is.
                                If bRewriteDefaultAttributesWhenLoadingProject Then
                                    For j = 0 To colcount
                                        If Not String.Equals(pk, dt.Columns(j).ColumnName) Then
                                            strValue = GetElementAttributeValue(nodeList.Item(i), dt.Columns(j).ColumnName)
                                            If strValue.Length > 0 Then
                                                If String.Equals(dt.Columns(j).ColumnName, "STYLE") Then
                                                    'feature style
                                                    Dim defaultStyle As IGraphicObjectStyle = GetGraphicObjectStyleFromSemicolonSeparatedText(strValue)
                                                    If defaultStyle IsNot Nothing Then
                                                        getDTData(0)(j) = GetByteArrayFromGraphicObjectStyle(defaultStyle)
                                                    End If
                                                Else
                                                    SetValueToDataRowItem(strValue, dt.Columns(j).DataType.FullName, getDTData(0)(j))
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Else
                                ' The new row is filled the same way as in
                                ' LoadFeatureDataTableRows, including the STYLE conversion and the
                                ' ByRef write-back.
                                Dim newDatarow As DataRow = dt.NewRow
                                For j = 0 To colcount
                                    strValue = GetElementAttributeValue(nodeList.Item(i), dt.Columns(j).ColumnName)
                                    If strValue.Length > 0 Then
                                        If String.Equals(dt.Columns(j).ColumnName, "STYLE") Then
                                            'feature style
                                            Dim defaultStyle As IGraphicObjectStyle = GetGraphicObjectStyleFromSemicolonSeparatedText(strValue)
                                            If defaultStyle IsNot Nothing Then
                                                newDatarow(j) = GetByteArrayFromGraphicObjectStyle(defaultStyle)
                                            End If
                                        Else
                                            SetValueToDataRowItem(strValue, dt.Columns(j).DataType.FullName, newDatarow(j))
                                        End If
                                    End If
                                Next
                                ' OBJECTID is replaced by the next number even when the file
                                ' supplied one, and even when OBJECTID is the matching key.
                                ' NextObjectId is a ByVal copy, so nothing outside this method
                                ' sees the increments. Example: with 41 passed in, two new rows
                                ' get 41 and 42.
                                If dt.Columns.Contains("OBJECTID") Then
                                    newDatarow("OBJECTID") = NextObjectId
                                    NextObjectId += 1
                                End If
                                dt.Rows.Add(newDatarow)
                            End If
                        End If
                    Next
                Else
                    ' Without a usable key, each item becomes an AND filter over all its non-empty
                    ' attributes. Example: NAME A and CODE 5, with CODE an integer column, gives
                    ' NAME='A' and CODE=5. OBJECTID and STYLE take part when the item carries
                    ' them.
                    Dim selection As StringBuilder = Nothing
                    For i = 0 To count
                        selection = New StringBuilder
                        For j = 0 To colcount
                            strValue = GetElementAttributeValue(nodeList.Item(i), dt.Columns(j).ColumnName)
                            If strValue.Length > 0 Then
                                If selection.Length > 0 Then selection.Append(" and ")
                                If dt.Columns(j).DataType Is GetType(String) Then
                                    selection.Append(String.Format("{0}='{1}'", dt.Columns(j).ColumnName, strValue.Replace("'", "''")))
                                Else
                                    selection.Append(String.Format("{0}={1}", dt.Columns(j).ColumnName, strValue))
                                End If
                            End If
                        Next
                        ' An item whose attributes are all empty builds no filter and is skipped.
                        ' Rows matching the filter are never updated in this branch; only an item
                        ' with no match is appended.
                        If selection.Length > 0 Then
                            getDTData = dt.Select(selection.ToString())
                            If getDTData Is Nothing OrElse getDTData.Length < 1 Then
                                Dim newDatarow As DataRow = dt.NewRow
                                For j = 0 To colcount
                                    strValue = GetElementAttributeValue(nodeList.Item(i), dt.Columns(j).ColumnName)
                                    If strValue.Length > 0 Then
                                        If String.Equals(dt.Columns(j).ColumnName, "STYLE") Then
                                            'feature style
                                            Dim defaultStyle As IGraphicObjectStyle = GetGraphicObjectStyleFromSemicolonSeparatedText(strValue)
                                            If defaultStyle IsNot Nothing Then
                                                newDatarow(j) = GetByteArrayFromGraphicObjectStyle(defaultStyle)
                                            End If
                                        Else
                                            SetValueToDataRowItem(strValue, dt.Columns(j).DataType.FullName, newDatarow(j))
                                        End If
                                    End If
                                Next
                                If dt.Columns.Contains("OBJECTID") Then
                                    newDatarow("OBJECTID") = NextObjectId
                                    NextObjectId += 1
                                End If
                                dt.Rows.Add(newDatarow)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:UpdateFeatureDataTableRows", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Sets value to data row item
    ''' </summary>
    ''' <param name="strValue">values in string</param>
    ''' <param name="ColumnDataTypeFullName">The data type of the column to which values are written</param>
    ''' <param name="DataRowItem">DataRowItem object to write value into</param>
    ''' <remarks></remarks>
    Private Sub SetValueToDataRowItem(ByVal strValue As String, ByVal ColumnDataTypeFullName As String, ByRef DataRowItem As Object)
        ' Converts strValue according to the full name of the column type and assigns it through
        ' the ByRef parameter. A type not listed, such as System.Decimal, leaves DataRowItem
        ' unchanged. Empty text gives DBNull, though the callers in this module skip empty values
        ' before calling.
        Try

            If strValue.Length > 0 Then
                Select Case ColumnDataTypeFullName
                    Case "System.String"
                        DataRowItem = strValue
                    Case "System.Int16"
                        ' Integer, date, Boolean, Char and Byte conversions go through Convert
                        ' with the current culture. Convert.ToBoolean takes only True or False
                        ' text, in any letter case, and Convert.ToChar needs exactly one
                        ' character.
                        DataRowItem = Convert.ToInt16(strValue)
                    Case "System.Int32"
                        DataRowItem = Convert.ToInt32(strValue)
                    Case "System.Int64"
                        DataRowItem = Convert.ToInt64(strValue)
                    Case "System.Single"
                        Dim testValue As Single
                        ' Text that the current culture cannot parse as Single is first passed
                        ' through StringToNumber, and that result is converted. Text it can parse
                        ' is converted directly; the Double case below works the same way.
                        If Single.TryParse(strValue, testValue) = False Then strValue = StringToNumber(strValue)
                        DataRowItem = Convert.ToSingle(strValue)
                    Case "System.Double"
                        Dim testValue As Double
                        If Double.TryParse(strValue, testValue) = False Then strValue = StringToNumber(strValue)
                        DataRowItem = Convert.ToDouble(strValue)
                    Case "System.DateTime"
                        DataRowItem = Convert.ToDateTime(strValue)
                    Case "System.Boolean"
                        DataRowItem = Convert.ToBoolean(strValue)
                    Case "System.Char"
                        DataRowItem = Convert.ToChar(strValue)
                    Case "System.Byte"
                        DataRowItem = Convert.ToByte(strValue)
                    Case "System.Byte[]"
                        Dim decodedStringBytes As Byte()
                        ' Byte[] columns hold Base64 text, the form CreateTableDataElement writes
                        ' for byte arrays.
                        decodedStringBytes = Convert.FromBase64String(strValue)
                        DataRowItem = decodedStringBytes
                End Select
            Else
                DataRowItem = System.DBNull.Value
            End If
        Catch ex As Exception
            ' A failed conversion is reported and swallowed. DataRowItem then still holds its
            ' incoming value, which the caller's ByRef write-back puts back into the row.
            GlobalWriteError("unEdDataXML:SetValueToDataRowItem", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads list of data relations from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadListOfDataRelations(root As XmlNode, boolUpdateStructure As Boolean)
        ' Merges data_relation items into objDataRelations, keyed on src_table and src_column
        ' without regard to case. The snapshot and clear happen only when the file has items, so
        ' an empty section leaves the list untouched, in update mode too. File items are added
        ' first, and a later item with the same key is dropped. Old entries are re-added after
        ' them only when their key is new.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                count -= 1
                Dim copyOfDS() As structDataRelations = Nothing
                If boolUpdateStructure Then
                    copyOfDS = objDataRelations.ToArray()
                    objDataRelations.Clear()
                End If
                For i = 0 To count
                    ' All six fields are assigned on every pass, so no value carries over from the
                    ' previous item.
                    Dim sDS As structDataRelations
                    sDS.src_table = GetElementAttributeValue(nodeList.Item(i), "src_table")
                    sDS.src_column = GetElementAttributeValue(nodeList.Item(i), "src_column")
                    sDS.rel_table = GetElementAttributeValue(nodeList.Item(i), "rel_table")
                    sDS.rel_column = GetElementAttributeValue(nodeList.Item(i), "rel_column")
                    sDS.show_column = GetElementAttributeValue(nodeList.Item(i), "show_column")
                    sDS.order_column = GetElementAttributeValue(nodeList.Item(i), "order_column")
                    If Not IsDataRelationsInList(sDS) Then objDataRelations.Add(sDS)
                Next
                If boolUpdateStructure AndAlso copyOfDS IsNot Nothing AndAlso copyOfDS.Length > 0 Then
                    count = copyOfDS.Length - 1
                    For i = 0 To count
                        If Not IsDataRelationsInList(copyOfDS(i)) Then objDataRelations.Add(copyOfDS(i))
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadListOfDataRelations", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Check if DataRelations exist in DataRelations list.
    ''' </summary>
    ''' <param name="sDR">DataRelations structure to check</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Private Function IsDataRelationsInList(sDR As structDataRelations) As Boolean
        ' Lower-cases both sides with the current culture before comparing. rel_table, rel_column,
        ' show_column and order_column do not take part, so two relations that differ only there
        ' count as the same.
        Dim query = From dr As structDataRelations In objDataRelations.AsEnumerable Where String.Equals(dr.src_table.ToLower, sDR.src_table.ToLower) AndAlso String.Equals(dr.src_column.ToLower, sDR.src_column.ToLower) Select dr
        If query.Count > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Loads list of Label definitions from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadListOfLabelDefinitions(root As XmlNode, boolUpdateStructure As Boolean)
        ' Merges label definitions keyed on target_table alone, without regard to case, so no two
        ' definitions added here share a target table. As with relations, the snapshot is taken
        ' only when the file has items and file entries come first. Earlier definitions return
        ' only for target tables that the file did not cover.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                count -= 1
                Dim copyOfDS() As structLabelDef = Nothing
                If boolUpdateStructure Then
                    copyOfDS = objLabelDefinition.ToArray()
                    objLabelDefinition.Clear()
                End If
                Dim sDS As structLabelDef
                Dim strValue As String
                For i = 0 To count
                    sDS.description = GetElementAttributeValue(nodeList.Item(i), "description")
                    sDS.source_table = GetElementAttributeValue(nodeList.Item(i), "source_table")
                    sDS.target_table = GetElementAttributeValue(nodeList.Item(i), "target_table")
                    sDS.target_value = GetElementAttributeValue(nodeList.Item(i), "target_value")
                    ' XmlDocument has already decoded the attribute once, and these replacements
                    ' decode a second layer. &amp; is handled first, so a parsed value of &amp;lt;
                    ' ends as "<". The other names are not XML's predefined entities and reach
                    ' this point only as plain text.
                    If sDS.target_value.Contains("&amp;") Then sDS.target_value = sDS.target_value.Replace("&amp;", "&")
                    If sDS.target_value.Contains("&quot;") Then sDS.target_value = sDS.target_value.Replace("&quot;", """")
                    If sDS.target_value.Contains("&gt;") Then sDS.target_value = sDS.target_value.Replace("&gt;", ">")
                    If sDS.target_value.Contains("&lt;") Then sDS.target_value = sDS.target_value.Replace("&lt;", "<")
                    If sDS.target_value.Contains("&circ;") Then sDS.target_value = sDS.target_value.Replace("&circ;", "^")
                    If sDS.target_value.Contains("&tilde;") Then sDS.target_value = sDS.target_value.Replace("&tilde;", "~")
                    If sDS.target_value.Contains("&permil;") Then sDS.target_value = sDS.target_value.Replace("&permil;", "‰")
                    If sDS.target_value.Contains("&divide;") Then sDS.target_value = sDS.target_value.Replace("&divide;", "÷")

                    ' A fresh clsFont is created for each item, so definitions never share a font.
                    ' Bold and italic are set only when given; otherwise they keep the new
                    ' clsFont's own values.
                    sDS.Font = New clsFont
                    sDS.Font.Name = GetElementAttributeValue(nodeList.Item(i), "font_name")

                    strValue = GetElementAttributeValue(nodeList.Item(i), "font_size")
                    ' Font size falls back to 2 when font_size is missing or not numeric.
                    ' IsNumeric and CSng both follow the current culture, as Single.ToString does
                    ' when CreateLabelDefinitionElement saves.
                    If IsNumeric(strValue) Then
                        sDS.Font.Size = CSng(strValue)
                    Else
                        sDS.Font.Size = 2
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "font_bold")
                    If strValue.Length > 0 Then sDS.Font.Bold = CBool(strValue)
                    strValue = GetElementAttributeValue(nodeList.Item(i), "font_italic")
                    If strValue.Length > 0 Then sDS.Font.Italic = CBool(strValue)
                    ' alignment and line_alignment hold the integer value of StringAlignment, as
                    ' CreateLabelDefinitionElement writes them. A missing value means Near.
                    strValue = GetElementAttributeValue(nodeList.Item(i), "alignment")
                    If strValue.Length > 0 Then
                        sDS.Font.Alignment = CInt(strValue)
                    Else
                        sDS.Font.Alignment = Drawing.StringAlignment.Near
                    End If

                    strValue = GetElementAttributeValue(nodeList.Item(i), "line_alignment")
                    If strValue.Length > 0 Then
                        sDS.Font.LineAlignment = CInt(strValue)
                    Else
                        sDS.Font.LineAlignment = Drawing.StringAlignment.Near
                    End If

                    ' A missing or non-numeric orientation is stored as -1. Missing or non-numeric
                    ' offsets below become 0.
                    strValue = GetElementAttributeValue(nodeList.Item(i), "font_orientation")
                    If IsNumeric(strValue) Then
                        sDS.Font.Orientation = CSng(strValue)
                    Else
                        sDS.Font.Orientation = -1
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "offset_x")
                    If IsNumeric(strValue) Then
                        sDS.offset.X = CSng(strValue)
                    Else
                        sDS.offset.X = 0
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "offset_y")
                    If IsNumeric(strValue) Then
                        sDS.offset.Y = CSng(strValue)
                    Else
                        sDS.offset.Y = 0
                    End If
                    ' Duplicates inside the file are resolved in order: the first item for a
                    ' target table is kept.
                    If Not IsLabelDefInList(sDS) Then objLabelDefinition.Add(sDS)
                Next
                If boolUpdateStructure AndAlso copyOfDS IsNot Nothing AndAlso copyOfDS.Length > 0 Then
                    count = copyOfDS.Length - 1
                    For i = 0 To count
                        If Not IsLabelDefInList(copyOfDS(i)) Then objLabelDefinition.Add(copyOfDS(i))
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadListOfLabelDefinitions", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Check if LabelDef exist in LabelDefinition list.
    ''' </summary>
    ''' <param name="sLD">LabelDef structure to check</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Private Function IsLabelDefInList(sLD As structLabelDef) As Boolean
        Dim query = From ld As structLabelDef In objLabelDefinition.AsEnumerable Where String.Equals(ld.target_table.ToLower, sLD.target_table.ToLower) Select ld
        If query.Count > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Loads list of connectivity rules from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadListOfConnectivityRules(root As XmlNode, boolUpdateStructure As Boolean)
        ' Merges connectivity rules with the same snapshot-then-restore scheme as relations and
        ' labels, keyed as IsConRulesInList compares. sDS is declared once, outside the loop.
        ' to_edge_feature_action and cardinality are set only when present, so an item that omits
        ' them carries over the previous item's values.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("item")
            Dim count As Integer = nodeList.Count
            If count > 0 Then
                count -= 1
                Dim copyOfDS() As structConnectivityRules = Nothing
                If boolUpdateStructure Then
                    copyOfDS = objConRules.ToArray()
                    objConRules.Clear()
                End If
                Dim sDS As structConnectivityRules
                Dim strValue As String


                For i = 0 To count
                    sDS.from_feature = GetElementAttributeValue(nodeList.Item(i), "from_feature")
                    strValue = GetElementAttributeValue(nodeList.Item(i), "from_feature_type")
                    If strValue.Length > 0 Then
                        sDS.from_feature_type = CInt(strValue)
                    Else
                        ' -999999 marks a feature type given as empty.
                        ' CreateConnectivityRulesElement turns that value back into an empty
                        ' attribute, so the marker survives a save and reload.
                        sDS.from_feature_type = -999999
                    End If
                    sDS.to_feature = GetElementAttributeValue(nodeList.Item(i), "to_feature")
                    strValue = GetElementAttributeValue(nodeList.Item(i), "to_feature_type")
                    If strValue.Length > 0 Then
                        sDS.to_feature_type = CInt(strValue)
                    Else
                        sDS.to_feature_type = -999999
                    End If
                    sDS.via_feature = GetElementAttributeValue(nodeList.Item(i), "via_feature")
                    strValue = GetElementAttributeValue(nodeList.Item(i), "via_feature_type")
                    If strValue.Length > 0 Then
                        sDS.via_feature_type = CInt(strValue)
                    Else
                        sDS.via_feature_type = -999999
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "to_edge_feature_action")
                    If strValue.Length > 0 Then
                        sDS.to_edge_feature_action = CInt(strValue)
                    End If
                    strValue = GetElementAttributeValue(nodeList.Item(i), "cardinality")
                    If strValue.Length > 0 Then
                        sDS.cardinality = CInt(strValue)
                    End If
                    ' Both apply flags default to True when their attribute is missing. They are
                    ' reset for each item, so they never carry over.
                    sDS.on_edit_apply = True
                    strValue = GetElementAttributeValue(nodeList.Item(i), "on_edit_apply")
                    If strValue.Length > 0 Then
                        sDS.on_edit_apply = CBool(strValue)
                    End If
                    sDS.on_create_apply = True
                    strValue = GetElementAttributeValue(nodeList.Item(i), "on_create_apply")
                    If strValue.Length > 0 Then
                        sDS.on_create_apply = CBool(strValue)
                    End If
                    If Not IsConRulesInList(sDS) Then objConRules.Add(sDS)
                Next
                If boolUpdateStructure AndAlso copyOfDS IsNot Nothing AndAlso copyOfDS.Length > 0 Then
                    count = copyOfDS.Length - 1
                    For i = 0 To count
                        If Not IsConRulesInList(copyOfDS(i)) Then objConRules.Add(copyOfDS(i))
                    Next
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadListOfConnectivityRules", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Check if connectivity rule exist in connectivity rules list.
    ''' </summary>
    ''' <param name="sCR">connectivity rule structure to check</param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Private Function IsConRulesInList(sCR As structConnectivityRules) As Boolean
        ' Rules match on from, via and to feature names (case-insensitive) and on the from and to
        ' types. The other fields do not count.
        Dim query = From cr As structConnectivityRules In objConRules.AsEnumerable Where String.Equals(cr.from_feature.ToLower, sCR.from_feature.ToLower) AndAlso cr.from_feature_type = sCR.from_feature_type AndAlso String.Equals(cr.via_feature.ToLower, sCR.via_feature.ToLower) AndAlso String.Equals(cr.to_feature.ToLower, sCR.to_feature.ToLower) AndAlso cr.to_feature_type = sCR.to_feature_type Select cr
        If query.Count > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Loads default view settings from XML stream
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Private Sub LoadDefaultView(root As XmlNode)
        ' Reopens the forms listed in default_view. Only form_type 1 is handled: the plan is built
        ' from the element, registered in objPlans under its name, and a new plan window is
        ' pointed at it. Other form types are ignored.
        Try
            Dim nodeList As XmlNodeList = root.SelectNodes("open_form")
            If nodeList IsNot Nothing AndAlso nodeList.Count > 0 Then
                Dim frmMDI As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                Dim viewtype As String = String.Empty
                For i = 0 To nodeList.Count - 1
                    viewtype = GetElementAttributeValue(nodeList.Item(i), "form_type")
                    If viewtype.Length > 0 Then
                        Select Case viewtype
                            Case "1"
                                Dim objPlan As unEdPlan = LoadUnEdPlan(nodeList.Item(i))
                                ' The plan is registered before the window is created, so it stays
                                ' in objPlans even when GetNewPlanWindow returns Nothing. An
                                ' exception here or below ends the loop and skips the remaining
                                ' forms.
                                objPlans.Add(objPlan.Name, objPlan)
                                Dim frmPlan As unEdFrmPlan = frmMDI.GetNewPlanWindow()
                                If frmPlan IsNot Nothing Then
                                    frmPlan.PlanName = objPlan.Name
                                    frmPlan.IsShown = True
                                End If
                        End Select
                    End If

                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadDefaultView", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a unEdPlan named after the caption attribute and adds each plan_table by name with
    ''' its show flag, passing fixed False and empty arguments for the rest. CBool on a missing show
    ''' attribute throws, which ends the loop; the plan is still returned with the tables added
    ''' before that point.
    ''' </summary>
    Private Function LoadUnEdPlan(root As XmlNode) As unEdPlan
        Dim objPlan As New unEdPlan()

        Try
            objPlan.Name = GetElementAttributeValue(root, "caption")
            Dim subRoot As XmlNodeList = root.SelectNodes("plan_table")
            If subRoot IsNot Nothing AndAlso subRoot.Count > 0 Then
                Dim showTable As String = String.Empty
                For i = 0 To subRoot.Count - 1
                    showTable = GetElementAttributeValue(subRoot.Item(i), "show")
                    objPlan.TableAdd(GetElementAttributeValue(subRoot.Item(i), "name"), CBool(showTable), False, False, False, False, "")
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadUnEdPlan", ex, "", "unEd")
        End Try
        Return objPlan
    End Function
    ''' <summary>
    ''' Loads data table columns from structure definition file
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <param name="column_list"></param>
    ''' <remarks></remarks>
    Public Sub LoadStructureDefinitionFile(ByVal strFileName As String, ByVal column_list As List(Of DataColumn))
        ' Reads an update_table_structure file into a new, empty DataTable through
        ' LoadFeatureDataTableColumns, outside update mode. Its DataColumn objects are then
        ' appended to column_list, which is not cleared first. The columns remain members of dT,
        ' so a caller must remove them from it or copy them before adding them to another
        ' DataTable. A missing file or a wrong root adds nothing.
        Try
            Dim frmMDI As unEdMDIForm = My.Application.OpenForms("unEdMDIForm")
            frmMDI.status.Text = UpdateLanguageOfItem("status.loading_data_from_struct_file")
            frmMDI.StatusStrip.Refresh()
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                If Not String.Equals(root.Name, "update_table_structure") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_table_structure_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Sub
                End If
                Dim dT As New DataTable
                Dim subRoot As XmlNode = root.SelectSingleNode("columns")
                If subRoot IsNot Nothing Then
                    LoadFeatureDataTableColumns(subRoot, dT, False)
                    For Each col As DataColumn In dT.Columns
                        column_list.Add(col)
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadStructureDefinitionFile", ex, "", "unEd")
        End Try
    End Sub


    ''' <summary>
    ''' Loads attribut value from XMLELement
    ''' </summary>
    ''' <param name="root">XML elemenet from which to load attribute value</param>
    ''' <param name="strAttributeName">Attribute name</param>
    ''' <returns>Attribute value</returns>
    ''' <remarks></remarks>
    Friend Function GetElementAttributeValue(root As XmlNode, strAttributeName As String) As String
        ' Returns the attribute's text, or an empty string when the node is Nothing, has no
        ' attributes, or lacks the attribute; it never returns Nothing. Callers therefore cannot
        ' tell a missing attribute from an empty one, and they test Length rather than Nothing. A
        ' node whose Attributes is Nothing, such as a text node, throws on Count and also ends
        ' with the empty string.
        Try
            If root IsNot Nothing AndAlso root.Attributes.Count > 0 Then
                ' The attribute lookup is case-sensitive, so version and Version are different
                ' attributes.
                Dim xmlAttReal As XmlAttribute = root.Attributes(strAttributeName)
                If xmlAttReal IsNot Nothing Then
                    Return xmlAttReal.Value
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdStyle:GetElementAttributeValue", ex, "", "unEd")
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Writes the columns of one table as an update_table_structure file, the format that
    ''' LoadStructureDefinitionFile reads. The declaration carries the header name of
    ''' Encoding.Default, and XmlDocument.Save writes in the encoding the declaration names, so the
    ''' file uses the machine's default encoding. An existing file at that path is overwritten.
    ''' </summary>
    Public Sub SaveStructureDefinitionFile(ByVal strFileName As String, ByVal columns As DataColumnCollection)
        Try

            'create XML document and Declaration
            Dim xmlDoc As XmlDocument = New XmlDocument()
            Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)

            Dim xmlRoot As XmlElement = xmlDoc.CreateElement("update_table_structure")
            xmlDoc.AppendChild(xmlRoot)

            Dim subRoot As XmlElement = CreateTableColumnsElement(xmlDoc, columns)
            xmlRoot.AppendChild(subRoot)

            'save file
            xmlDoc.Save(strFileName)
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:SaveStructureDefinitionFile", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the whole structure file from the shared collections and writes it to
    ''' ApplicationInfo.ProjectName, replacing the file there. Sections are appended in the order
    ''' that LoadFeatureStructureFile reads them. Each Create method catches its own errors and
    ''' still returns its element, so a failure inside one section saves that section partly and the
    ''' others in full.
    ''' </summary>
    Public Sub SaveDataStructureFile()
        Try
            Dim strFileName As String = ApplicationInfo.ProjectName
            'create XML document and Declaration
            Dim xmlDoc As XmlDocument = New XmlDocument()
            Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)

            Dim xmlRoot As XmlElement = xmlDoc.CreateElement("unEdFeatureStructure")
            xmlDoc.AppendChild(xmlRoot)

            Dim subRoot As XmlElement

            'create Settings element
            subRoot = SaveSettings(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create datasets definition element
            subRoot = CreateDatasetListElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create tables definition element
            subRoot = CreateTableListElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create tables structure elements
            subRoot = CreateTablesElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create list of datarelation element
            subRoot = CreateDataRelationElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create list of labels definition element
            subRoot = CreateLabelDefinitionElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'create list of connectivities definition element
            subRoot = CreateConnectivityRulesElement(xmlDoc)
            xmlRoot.AppendChild(subRoot)

            'save file
            xmlDoc.Save(strFileName)
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:SaveDataStructureFile", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Creates settings XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns>Settings element</returns>
    ''' <remarks></remarks>
    Private Function SaveSettings(xmlDoc As XmlDocument) As XmlElement
        ' Version, model and name are written as the string forms of the ProjectInfo fields;
        ' LoadSettings reads the same three attributes back.
        Dim subRoot As XmlElement = xmlDoc.CreateElement("settings")
        Try
            subRoot.SetAttribute("version", ProjectInfo.Version)
            subRoot.SetAttribute("model", ProjectInfo.Model)
            subRoot.SetAttribute("name", ProjectInfo.Application)
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:SaveSettings", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates dataset list XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns>Datasets element</returns>
    ''' <remarks></remarks>
    Private Function CreateDatasetListElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("dataset_list")
        Try
            ' All datasets are written, system ones included. On reload, LoadListOfDatasets adds
            ' the system datasets first and drops the file's copies by name.
            If objDataSets.Count > 0 Then
                For i = 0 To objDataSets.Count - 1
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    xmlItem.SetAttribute("name", objDataSets(i).name)
                    xmlItem.SetAttribute("parent", objDataSets(i).parent)
                    xmlItem.SetAttribute("description", objDataSets(i).description)
                    xmlItem.SetAttribute("expanded", objDataSets(i).expanded.ToString())
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateDatasetListElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates table list XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns>Table list element</returns>
    ''' <remarks></remarks>
    Private Function CreateTableListElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("table_list")
        Try
            If objTables.Count > 0 Then
                For Each kvp As KeyValuePair(Of String, clsFeatureTable) In objTables
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    ' Writes one item per table, in the enumeration order of objTables.
                    ' FeatureType and DataSourceType are stored as integers, matching the CInt
                    ' reads in LoadListOfTables.
                    xmlItem.SetAttribute("name", kvp.Value.Name)
                    xmlItem.SetAttribute("dataset", kvp.Value.DataSet)
                    xmlItem.SetAttribute("feature_type", CInt(kvp.Value.FeatureType).ToString())
                    xmlItem.SetAttribute("source_type", CInt(kvp.Value.DataSourceType).ToString())
                    xmlItem.SetAttribute("source_name", kvp.Value.DataSourceName)
                    xmlItem.SetAttribute("source_reference", kvp.Value.DataSourceReference)
                    xmlItem.SetAttribute("description", kvp.Value.Description)
                    ' Spatial tables store their default style as Base64 of its byte form.
                    ' Non-spatial tables get an empty style, which LoadListOfTables never reads,
                    ' because it decodes styles only for spatial types.
                    If kvp.Value.FeatureType <> enumFeatureType.ftNonSpatial Then
                        Dim styleByteArray = GetByteArrayFromGraphicObjectStyle(kvp.Value.DefaultStyle)
                        xmlItem.SetAttribute("style", Convert.ToBase64String(styleByteArray))
                    Else
                        xmlItem.SetAttribute("style", "")
                    End If
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateTableListElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function

    ''' <summary>
    ''' Creates tables XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns>Table root element</returns>
    ''' <remarks></remarks>
    Private Function CreateTablesElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("tables")
        Try
            If objTables.Count > 0 Then
                For Each kvp As KeyValuePair(Of String, clsFeatureTable) In objTables
                    ' The table's name becomes an element name, so it has to be a valid XML name;
                    ' otherwise CreateElement throws, and the catch returns the tables written so
                    ' far. LoadFeatureTable finds the table again through this element name.
                    Dim tabOT As XmlElement = xmlDoc.CreateElement(kvp.Value.Name)
                    Dim tabOTConfig As XmlElement
                    tabOTConfig = CreateTableColumnsElement(xmlDoc, kvp.Value.DataTable.Columns)
                    tabOT.AppendChild(tabOTConfig)
                    tabOTConfig = CreateTableDataElement(xmlDoc, kvp.Value.DataTable)
                    tabOT.AppendChild(tabOTConfig)
                    subRoot.AppendChild(tabOT)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateTablesElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates table columns definition XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <param name="columns">columns</param>
    ''' <returns>Table columns element</returns>
    ''' <remarks></remarks>
    Private Function CreateTableColumnsElement(xmlDoc As XmlDocument, columns As DataColumnCollection) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("columns")
        Try
            If columns.Count > 0 Then
                For Each col As DataColumn In columns
                    Dim xmlItem As XmlElement = CreateTableColumnElement(xmlDoc, col)
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateTableColumnsElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates one definition XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <param name="column">column to be serialized</param>
    ''' <returns>column element</returns>
    ''' <remarks></remarks>
    Private Function CreateTableColumnElement(xmlDoc As XmlDocument, column As DataColumn) As XmlElement
        ' Writes one column using the attribute names that LoadFeatureDataTableColumns reads.
        ' data_type is the framework full name, which Type.GetType resolves on load.
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
        Try
            xmlItem.SetAttribute("name", column.ColumnName)
            xmlItem.SetAttribute("description", column.Caption)
            xmlItem.SetAttribute("data_type", column.DataType.FullName)
            ' The default is written with ToString in the current culture, and only when it is not
            ' DBNull. LoadFeatureDataTableColumns parses it back with the conversion for the
            ' column's type.
            If Not String.Equals(column.DefaultValue.GetType.FullName, "System.DBNull") Then xmlItem.SetAttribute("default_value", column.DefaultValue.ToString())
            If String.Equals(column.DataType.FullName, "System.String") Then xmlItem.SetAttribute("max_length", column.MaxLength.ToString())
            ' Unique, auto_increment and primary_key are written only when true; the reader treats
            ' a missing attribute as False.
            If column.Unique Then xmlItem.SetAttribute("unique", column.Unique.ToString())
            If column.AutoIncrement Then xmlItem.SetAttribute("auto_increment", column.AutoIncrement.ToString())
            ' A column is marked when it is one of the table's key columns. For a composite key
            ' each member is marked, and LoadFeatureDataTableColumns then sets the key to the last
            ' marked column.
            If Array.IndexOf(column.Table.PrimaryKey, column) >= 0 Then xmlItem.SetAttribute("primary_key", True.ToString())
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateTableColumnElement", ex, "", "unEd")
        End Try
        Return xmlItem
    End Function
    ''' <summary>
    ''' Creates table data XMLELement
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <param name="dT">datatable to be serialized</param>
    ''' <returns>table data element</returns>
    ''' <remarks></remarks>
    Private Function CreateTableDataElement(xmlDoc As XmlDocument, dT As DataTable) As XmlElement
        ' Writes one item per row, with one attribute per column named after the column. DBNull
        ' becomes an empty value, byte arrays become Base64, and everything else becomes its
        ' ToString text in the current culture. On reload an empty value counts as not given, so
        ' the cell takes the column default instead of DBNull.
        Dim subRoot As XmlElement = xmlDoc.CreateElement("data")
        Dim column_type As String
        Try
            If dT.Columns.Count > 0 AndAlso dT.Rows.Count > 0 Then
                column_type = String.Empty
                For i = 0 To dT.Rows.Count - 1
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    For Each col As DataColumn In dT.Columns
                        ' The type of the stored value, not the column's DataType, chooses the
                        ' encoding, so DBNull is recognised in any column.
                        column_type = dT.Rows.Item(i)(col.ColumnName).GetType.FullName

                        If String.Equals(column_type, "System.DBNull") Then
                            xmlItem.SetAttribute(col.ColumnName, "")
                        ElseIf String.Equals(column_type, "System.Byte[]") Then
                            Dim byteArray = CType(dT.Rows.Item(i)(col.ColumnName), Byte())
                            xmlItem.SetAttribute(col.ColumnName, Convert.ToBase64String(byteArray))
                        Else
                            xmlItem.SetAttribute(col.ColumnName, dT.Rows.Item(i)(col.ColumnName).ToString())
                        End If
                    Next
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateTableDataElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates datarelation XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <returns>datarelation element</returns>
    ''' <remarks></remarks>
    Private Function CreateDataRelationElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("data_relation")
        Try
            If objDataRelations.Count > 0 Then
                For i = 0 To objDataRelations.Count - 1
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    xmlItem.SetAttribute("src_table", objDataRelations(i).src_table)
                    xmlItem.SetAttribute("src_column", objDataRelations(i).src_column)
                    xmlItem.SetAttribute("rel_table", objDataRelations(i).rel_table)
                    xmlItem.SetAttribute("rel_column", objDataRelations(i).rel_column)
                    xmlItem.SetAttribute("show_column", objDataRelations(i).show_column)
                    xmlItem.SetAttribute("order_column", objDataRelations(i).order_column)
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateDataRelationElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates label definition XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <returns>XMlElement</returns>
    ''' <remarks></remarks>
    Private Function CreateLabelDefinitionElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("labels_def")
        Try
            If objLabelDefinition.Count > 0 Then
                For i = 0 To objLabelDefinition.Count - 1
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    xmlItem.SetAttribute("description", objLabelDefinition(i).description)
                    xmlItem.SetAttribute("source_table", objLabelDefinition(i).source_table)
                    xmlItem.SetAttribute("target_table", objLabelDefinition(i).target_table)
                    xmlItem.SetAttribute("target_value", objLabelDefinition(i).target_value)
                    xmlItem.SetAttribute("font_name", objLabelDefinition(i).Font.Name)
                    ' Font size, orientation and offsets use ToString in the current culture and
                    ' are read back with IsNumeric and CSng. The alignments are written as their
                    ' integer enum values.
                    xmlItem.SetAttribute("font_size", objLabelDefinition(i).Font.Size.ToString())
                    xmlItem.SetAttribute("font_bold", objLabelDefinition(i).Font.Bold.ToString())
                    xmlItem.SetAttribute("font_italic", objLabelDefinition(i).Font.Italic.ToString())
                    xmlItem.SetAttribute("font_orientation", objLabelDefinition(i).Font.Orientation.ToString())
                    xmlItem.SetAttribute("alignment", CInt(objLabelDefinition(i).Font.Alignment).ToString())
                    xmlItem.SetAttribute("line_alignment", CInt(objLabelDefinition(i).Font.LineAlignment).ToString())
                    xmlItem.SetAttribute("offset_x", objLabelDefinition(i).offset.X.ToString())
                    xmlItem.SetAttribute("offset_y", objLabelDefinition(i).offset.Y.ToString())
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateLabelDefinitionElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function
    ''' <summary>
    ''' Creates connectivity rules XMLElement 
    ''' </summary>
    ''' <param name="xmlDoc">root element</param>
    ''' <returns>connectivity rules element</returns>
    ''' <remarks></remarks>
    Private Function CreateConnectivityRulesElement(xmlDoc As XmlDocument) As XmlElement
        Dim subRoot As XmlElement = xmlDoc.CreateElement("connectivity_rules")
        Try
            If objConRules.Count > 0 Then
                For i = 0 To objConRules.Count - 1
                    Dim xmlItem As XmlElement = xmlDoc.CreateElement("item")
                    With objConRules(i)
                        xmlItem.SetAttribute("from_feature", .from_feature)
                        ' The -999999 marker for a type given as empty is written as an empty
                        ' attribute, and LoadListOfConnectivityRules turns that back into -999999.
                        If .from_feature_type = -999999 Then
                            xmlItem.SetAttribute("from_feature_type", "")
                        Else
                            xmlItem.SetAttribute("from_feature_type", .from_feature_type.ToString())
                        End If
                        xmlItem.SetAttribute("to_feature", .to_feature)
                        If .to_feature_type = -999999 Then
                            xmlItem.SetAttribute("to_feature_type", "")
                        Else
                            xmlItem.SetAttribute("to_feature_type", .to_feature_type.ToString())
                        End If
                        xmlItem.SetAttribute("via_feature", .via_feature)
                        If .via_feature_type = -999999 Then
                            xmlItem.SetAttribute("via_feature_type", "")
                        Else
                            xmlItem.SetAttribute("via_feature_type", .via_feature_type.ToString())
                        End If
                        xmlItem.SetAttribute("to_edge_feature_action", .to_edge_feature_action.ToString())
                        xmlItem.SetAttribute("cardinality", .cardinality.ToString())
                        xmlItem.SetAttribute("on_edit_apply", .on_edit_apply.ToString())
                        xmlItem.SetAttribute("on_create_apply", .on_create_apply.ToString())
                    End With
                    subRoot.AppendChild(xmlItem)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:CreateConnectivityRulesElement", ex, "", "unEd")
        End Try
        Return subRoot
    End Function


    ''' <summary>
    ''' loads Data Transfer File
    ''' </summary>
    ''' <param name="strFileName">filename to load</param>
    ''' <param name="xmlDoc">XMLDocument to return</param>
    ''' <param name="xmlSeznam">nodes[] of tables to be transfered</param>
    ''' <returns>boolean success/fail</returns>
    ''' <remarks></remarks>
    Public Function LoadDataTransferFile(ByVal strFileName As String, ByRef xmlDoc As XmlDocument, ByRef xmlSeznam As XmlNodeList) As Boolean
        ' Opens a data_transfer file and hands back the document and its table elements through
        ' the ByRef parameters. Returns True only when the root is data_transfer and at least one
        ' table element exists. A wrong root shows a message and returns False, though xmlDoc has
        ' already been replaced. Each returned node has the form that LoadTableOfDataTransferFile
        ' reads.
        Dim result As Boolean = False
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                xmlDoc = New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                If Not String.Equals(root.Name, "data_transfer") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_data_transfer_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Function
                End If
                ' SelectNodes returns an empty list, not Nothing, when there are no table
                ' elements, so Count can be tested directly.
                xmlSeznam = root.SelectNodes("table")
                If xmlSeznam.Count > 0 Then
                    result = True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadDataTransferFile", ex, "", "unEd")
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Loads Data Transfer file of table
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="strTargetTable">target table name</param>
    ''' <param name="strSourceTable">source table name</param>
    ''' <param name="strSelection">selection clause</param>
    ''' <param name="lstTargetColumn">column list for target table</param>
    ''' <param name="lstSourceColumn">column list for source table</param>
    ''' <param name="lstCaseList">cases list (**replace values from source table to target values)</param>
    ''' <param name="lstValueList">set value list (**replace values in target column with new values)</param>
    ''' <remarks></remarks>
    Public Sub LoadTableOfDataTransferFile(root As XmlNode, ByRef strTargetTable As String, ByRef strSourceTable As String, ByRef strSelection As String, ByRef lstTargetColumn As List(Of String), ByRef lstSourceColumn As List(Of String), ByRef lstCaseList As List(Of List(Of structCase)), ByRef lstValueList As List(Of Object))
        ' Reads one table element: its target, source and selection attributes, then one entry per
        ' column element in four parallel lists. Index i in lstTargetColumn, lstSourceColumn,
        ' lstValueList and lstCaseList always describes the same column. Example: two columns, the
        ' second with value 7 and two cases, give lists of length 2, with lstValueList(1) holding
        ' the text 7 and lstCaseList(1) two target/source pairs.
        Try
            strTargetTable = GetElementAttributeValue(root, "target")
            strSourceTable = GetElementAttributeValue(root, "source")
            strSelection = GetElementAttributeValue(root, "selection")
            lstCaseList = New List(Of List(Of structCase))
            Dim nodeListOfColumns As XmlNodeList = root.SelectNodes("column")
            If nodeListOfColumns IsNot Nothing AndAlso nodeListOfColumns.Count > 0 Then
                Dim cLoop As Integer = nodeListOfColumns.Count - 1
                lstTargetColumn = New List(Of String)
                lstSourceColumn = New List(Of String)
                lstCaseList = New List(Of List(Of structCase))
                lstValueList = New List(Of Object)
                Dim nodeListOfCases As XmlNodeList
                Dim lstCase As List(Of structCase)
                For itemCounter = 0 To cLoop
                    lstTargetColumn.Add(GetElementAttributeValue(nodeListOfColumns.Item(itemCounter), "target"))
                    lstSourceColumn.Add(GetElementAttributeValue(nodeListOfColumns.Item(itemCounter), "source"))
                    lstValueList.Add(GetElementAttributeValue(nodeListOfColumns.Item(itemCounter), "value"))
                    ' An empty value attribute is stored as Nothing rather than an empty string,
                    ' which marks a column without a fixed value.
                    If lstValueList(lstValueList.Count - 1).ToString.Length < 1 Then lstValueList(lstValueList.Count - 1) = Nothing
                    'DataTransfer->Table->Column->Cases->Case

                    lstCase = New List(Of structCase)

                    ' Every column gets its own case list, which is empty when the column has no
                    ' case elements, so lstCaseList stays aligned with the other lists.
                    nodeListOfCases = nodeListOfColumns.Item(itemCounter).SelectNodes("case")
                    If nodeListOfCases IsNot Nothing AndAlso nodeListOfCases.Count > 0 Then
                        Dim cLoopCases As Integer = nodeListOfCases.Count - 1
                        For caseCounter = 0 To cLoopCases
                            Dim sCases As structCase
                            sCases.TargetValue = GetElementAttributeValue(nodeListOfCases.Item(caseCounter), "target")
                            sCases.SourceValue = GetElementAttributeValue(nodeListOfCases.Item(caseCounter), "source")
                            lstCase.Add(sCases)
                        Next
                    End If
                    lstCaseList.Add(lstCase)
                Next
            Else
                ' Without column elements, lstSourceColumn, lstCaseList and lstValueList are
                ' returned as Nothing, while the table-level attributes are still set.
                lstSourceColumn = Nothing
                lstSourceColumn = Nothing
                lstCaseList = Nothing
                lstValueList = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadTableOfDataTransferFile", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads data Synchronization file
    ''' </summary>
    ''' <param name="strFileName">Datasync filename</param>
    ''' <param name="dbSourceCon">Source database connection</param>
    ''' <param name="dbTargetCon">Target database connection</param>
    ''' <param name="lstSourceTable">list of source tables names</param>
    ''' <param name="lstTargetTable">list of target query names</param>
    ''' <param name="lstSourceColumnJoin">list of source join columns names</param>
    ''' <param name="lstTargetColumnJoin">list of target join columns names</param>
    ''' <param name="IsJoinString">list of boolean values if column is string</param>
    ''' <param name="lstSourceColumn">list of lists of source table column names</param>
    ''' <param name="lstTargetColumn">list of lists of target query column names</param>
    ''' <param name="lstIsColumnString">list of lists of boolean values if column is string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadDataSynchronizationFile(ByVal strFileName As String, ByRef dbSourceCon As OleDb.OleDbConnection, ByRef dbTargetCon As OleDb.OleDbConnection, _
                                                ByRef lstSourceTable As List(Of String), ByRef lstTargetTable As List(Of String), ByRef lstSourceColumnJoin As List(Of String), ByRef lstTargetColumnJoin As List(Of String), ByRef IsJoinString As List(Of Boolean), _
                                                ByRef lstSourceColumn As List(Of List(Of String)), ByRef lstTargetColumn As List(Of List(Of String)), ByRef lstIsColumnString As List(Of List(Of Boolean))) As Boolean
        ' Resolves the source dataset and then the target dataset, each of which may prompt for a
        ' file, and only then reads the synchronization blocks. Each block accepted by
        ' LoadSynchroBlockOfDataSynchronization adds one entry to every output list, so all eight
        ' lists stay parallel and rejected blocks leave no gap. Returns True only when at least
        ' one block was accepted.
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                If Not String.Equals(root.Name, "data_synchronization") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_data_synchro_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Function
                End If
                Dim subRoot As XmlNode = root.SelectSingleNode("source_dataset")
                ' If the source dataset is rejected, the target is never asked for. A Nothing
                ' connection from a type 0 dataset still counts as success.
                If subRoot IsNot Nothing AndAlso LoadDatasetOfDataSynchronization(subRoot, UpdateLanguageOfItem("dialogue.open_source_dataset"), dbSourceCon) = True Then
                    subRoot = root.SelectSingleNode("target_dataset")
                    If subRoot IsNot Nothing AndAlso LoadDatasetOfDataSynchronization(subRoot, UpdateLanguageOfItem("dialogue.open_target_dataset"), dbTargetCon) = True Then
                        Dim nodeListOfSyncBlocks As XmlNodeList = root.SelectNodes("synchronization")
                        If nodeListOfSyncBlocks IsNot Nothing AndAlso nodeListOfSyncBlocks.Count > 0 Then
                            lstSourceTable = New List(Of String)
                            lstTargetTable = New List(Of String)
                            lstSourceColumnJoin = New List(Of String)
                            lstTargetColumnJoin = New List(Of String)
                            IsJoinString = New List(Of Boolean)
                            lstSourceColumn = New List(Of List(Of String))
                            lstTargetColumn = New List(Of List(Of String))
                            lstIsColumnString = New List(Of List(Of Boolean))
                            Dim sSourceTable As String
                            Dim sTargetTable As String
                            Dim sSourceColumnJoin As String
                            Dim sTargetColumnJoin As String
                            Dim bIsJoinString As Boolean
                            Dim slstSourceColumn As List(Of String)
                            Dim slstTargetColumn As List(Of String)
                            Dim slstIsColumnString As List(Of Boolean)
                            For iNode = 0 To nodeListOfSyncBlocks.Count - 1
                                sSourceTable = String.Empty
                                sTargetTable = String.Empty
                                sSourceColumnJoin = String.Empty
                                sTargetColumnJoin = String.Empty
                                slstSourceColumn = Nothing
                                slstTargetColumn = Nothing
                                ' Per-block values are reset before each call, so a rejected block
                                ' cannot leak its partial lists into the next one.
                                slstIsColumnString = Nothing

                                If LoadSynchroBlockOfDataSynchronization(nodeListOfSyncBlocks.Item(iNode), sSourceTable, sTargetTable, sSourceColumnJoin, sTargetColumnJoin, bIsJoinString, slstSourceColumn, slstTargetColumn, slstIsColumnString) = True Then
                                    lstSourceTable.Add(sSourceTable)
                                    lstTargetTable.Add(sTargetTable)
                                    lstSourceColumnJoin.Add(sSourceColumnJoin)
                                    lstTargetColumnJoin.Add(sTargetColumnJoin)
                                    IsJoinString.Add(bIsJoinString)
                                    lstSourceColumn.Add(slstSourceColumn)
                                    lstTargetColumn.Add(slstTargetColumn)
                                    lstIsColumnString.Add(slstIsColumnString)
                                End If
                            Next
                            If lstSourceTable.Count > 0 Then Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadDataSynchronizationFile", ex, "", "unEd")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns False only when the type attribute is empty, and then sets dbCon to Nothing. Type 0
    ''' also sets dbCon to Nothing. Any other type shows a file dialog and opens a connection only
    ''' when exactly one file was picked. It still returns True either way, leaving dbCon as passed
    ''' in when no single file was picked.
    ''' </summary>
    Private Function LoadDatasetOfDataSynchronization(root As XmlNode, file_open_caption As String, ByRef dbCon As OleDb.OleDbConnection) As Boolean
        Try
            Dim dataset_type As String
            dataset_type = GetElementAttributeValue(root, "type")
            If dataset_type.Length > 0 Then
                If String.Equals(dataset_type, "0") Then
                    'same project as unEd application
                    dbCon = Nothing
                Else
                    Dim filesPicked As List(Of String) = Nothing
                    'other project
                    filesPicked = ShowOpenFileDialogue(4, file_open_caption, False, True, "")
                    If filesPicked IsNot Nothing AndAlso filesPicked.Count = 1 Then
                        dbCon = GetOleDBConnection(filesPicked(0), False)
                    End If
                End If
                Return True
            Else
                dbCon = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadDatasetOfDataSynchronization", ex, "", "unEd")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Accepts a block only when its tables element names both a source and a target, its
    ''' join_by_columns element passes LoadColumnOfDataSynchronization, and at least one columns
    ''' element passes too. Columns that fail are skipped, which keeps the three column lists
    ''' parallel.
    ''' </summary>
    Private Function LoadSynchroBlockOfDataSynchronization(root As XmlNode, ByRef strSourceTable As String, ByRef strTargetTable As String, _
                                                           ByRef strSourceColumnJoin As String, ByRef strTargetColumnJoin As String, ByRef IsJoinString As Boolean, _
                                                           ByRef lstSourceColumn As List(Of String), ByRef lstTargetColumn As List(Of String), ByRef lstIsColumnString As List(Of Boolean)) As Boolean
        Try
            Dim subRoot As XmlNode

            subRoot = root.SelectSingleNode("tables")
            If subRoot IsNot Nothing Then
                strSourceTable = GetElementAttributeValue(subRoot, "source")
                strTargetTable = GetElementAttributeValue(subRoot, "target")
                If strSourceTable.Length > 0 AndAlso strTargetTable.Length > 0 Then
                    subRoot = root.SelectSingleNode("join_by_columns")
                    If subRoot IsNot Nothing AndAlso LoadColumnOfDataSynchronization(subRoot, strSourceColumnJoin, strTargetColumnJoin, IsJoinString) = True Then
                        Dim nodeListOfColumns As XmlNodeList = root.SelectNodes("columns")
                        If nodeListOfColumns IsNot Nothing AndAlso nodeListOfColumns.Count > 0 Then
                            lstSourceColumn = New List(Of String)
                            lstTargetColumn = New List(Of String)
                            lstIsColumnString = New List(Of Boolean)
                            Dim sSourceColumn As String
                            Dim sTargetColumn As String
                            Dim sIsJoinString As Boolean
                            For iNode = 0 To nodeListOfColumns.Count - 1
                                sSourceColumn = String.Empty
                                sTargetColumn = String.Empty
                                sIsJoinString = False
                                If LoadColumnOfDataSynchronization(nodeListOfColumns.Item(iNode), sSourceColumn, sTargetColumn, sIsJoinString) = True Then
                                    lstSourceColumn.Add(sSourceColumn)
                                    lstTargetColumn.Add(sTargetColumn)
                                    lstIsColumnString.Add(sIsJoinString)
                                End If
                            Next
                            If lstSourceColumn.Count > 0 Then Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadSynchroBlockOfDataSynchronization", ex, "", "unEd")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Requires a non-empty source and target. is_string is required as well: CBool throws on empty
    ''' text or text it cannot convert, and the catch then returns False, so such a column or join
    ''' is rejected.
    ''' </summary>
    Private Function LoadColumnOfDataSynchronization(root As XmlNode, ByRef source_column As String, ByRef target_column As String, ByRef is_string As Boolean) As Boolean
        Try
            source_column = GetElementAttributeValue(root, "source")
            If source_column.Length > 0 Then
                target_column = GetElementAttributeValue(root, "target")
                If target_column.Length > 0 Then
                    Dim b_string As String = GetElementAttributeValue(root, "is_string")
                    is_string = CBool(b_string)
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadColumnOfDataSynchronization", ex, "", "unEd")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Fills sTM from a unEdThematicMaps file, taking each scalar value from the InnerText of a
    ''' child element. Fields whose element is absent keep the values sTM had on entry. thema_type
    ''' and num_ranges fall back to 0 when their text is not an integer.
    ''' </summary>
    Friend Sub LoadThematicMap(strFileName As String, ByRef sTM As structThematicMap)
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                If Not String.Equals(root.Name, "unEdThematicMaps") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_thematic_maps_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Sub
                End If
                Dim subRoot As XmlNode = root.SelectSingleNode("name")
                If subRoot IsNot Nothing Then sTM.name = subRoot.InnerText
                subRoot = root.SelectSingleNode("src_table")
                If subRoot IsNot Nothing Then sTM.src_table = subRoot.InnerText
                subRoot = root.SelectSingleNode("src_column")
                If subRoot IsNot Nothing Then sTM.src_column = subRoot.InnerText
                subRoot = root.SelectSingleNode("thema_type")
                If subRoot IsNot Nothing Then
                    Dim thema_type As Integer = 0
                    If Integer.TryParse(subRoot.InnerText, thema_type) = False Then thema_type = 0
                    sTM.thema_type = thema_type
                End If
                subRoot = root.SelectSingleNode("num_ranges")
                If subRoot IsNot Nothing Then
                    Dim num_ranges As Integer = 0
                    If Integer.TryParse(subRoot.InnerText, num_ranges) = False Then num_ranges = 0
                    sTM.num_ranges = num_ranges
                End If
                ' When range items exist, their count overrides num_ranges and RangeArray is
                ' resized to match. Example: num_ranges 5 with three range_array_item elements
                ' gives num_ranges 3 and RangeArray indexes 0 to 2. With no items, num_ranges
                ' keeps the element's value and RangeArray is left as it was.
                Dim nodeListOfRanges As XmlNodeList = root.SelectNodes("range_array_item")
                If nodeListOfRanges.Count > 0 Then
                    sTM.num_ranges = nodeListOfRanges.Count
                    Dim cLoop As Integer = sTM.num_ranges - 1
                    ReDim sTM.RangeArray(cLoop)
                    For i = 0 To cLoop
                        sTM.RangeArray(i) = ReadThematicMapRange(nodeListOfRanges.Item(i))
                    Next
                End If

            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadThematicMap", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Reads one range from child elements. min_value and max_value use Double.TryParse in the
    ''' current culture and become 0 when the text does not parse. A missing or empty style element
    ''' gives Style Nothing.
    ''' </summary>
    Private Function ReadThematicMapRange(root As XmlNode) As structThematicMapRange
        Dim range As New structThematicMapRange
        Try
            Dim subRoot As XmlNode = root.SelectSingleNode("description")
            If subRoot IsNot Nothing Then range.description = subRoot.InnerText
            subRoot = root.SelectSingleNode("min_value")
            If subRoot IsNot Nothing Then
                Dim min_value As Double = 0
                If Double.TryParse(subRoot.InnerText, min_value) = False Then min_value = 0
                range.min_value = min_value
            End If
            subRoot = root.SelectSingleNode("max_value")
            If subRoot IsNot Nothing Then
                Dim max_value As Double = 0
                If Double.TryParse(subRoot.InnerText, max_value) = False Then max_value = 0
                range.max_value = max_value
            End If
            subRoot = root.SelectSingleNode("single_value")
            If subRoot IsNot Nothing Then range.single_value = subRoot.InnerText
            subRoot = root.SelectSingleNode("style")
            If subRoot IsNot Nothing AndAlso subRoot.InnerText.Length > 0 Then
                range.Style = GetGraphicObjectStyleFromSemicolonSeparatedText(subRoot.InnerText)
            Else
                range.Style = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:ReadThematicMapRange", ex, "", "unEd")
        End Try
        Return range
    End Function
    ''' <summary>
    ''' Writes sTM in the layout that LoadThematicMap reads. num_ranges and the range items are
    ''' written only when num_ranges is positive and RangeArray is non-empty. The loop indexes
    ''' RangeArray up to num_ranges - 1, so num_ranges must not exceed its length; otherwise the
    ''' exception skips the Save and nothing is written.
    ''' </summary>
    Friend Sub SaveThematicMap(strFileName As String, sTM As structThematicMap)
        Try
            Dim xmlDoc As New XmlDocument()
            Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)
            Dim xmlRoot As XmlElement = xmlDoc.CreateElement("unEdThematicMaps")
            xmlDoc.AppendChild(xmlRoot)
            Dim subRoot As XmlElement = xmlDoc.CreateElement("name")
            subRoot.InnerText = sTM.name
            xmlRoot.AppendChild(subRoot)
            subRoot = xmlDoc.CreateElement("src_table")
            subRoot.InnerText = sTM.src_table
            xmlRoot.AppendChild(subRoot)
            subRoot = xmlDoc.CreateElement("src_column")
            subRoot.InnerText = sTM.src_column
            xmlRoot.AppendChild(subRoot)
            subRoot = xmlDoc.CreateElement("thema_type")
            subRoot.InnerText = sTM.thema_type.ToString
            xmlRoot.AppendChild(subRoot)
            If sTM.num_ranges > 0 AndAlso sTM.RangeArray IsNot Nothing AndAlso sTM.RangeArray.Length > 0 Then
                subRoot = xmlDoc.CreateElement("num_ranges")
                subRoot.InnerText = sTM.num_ranges.ToString
                xmlRoot.AppendChild(subRoot)
                For i = 0 To sTM.num_ranges - 1
                    subRoot = GetThematicMapRange(sTM.RangeArray(i), xmlDoc)
                    xmlRoot.AppendChild(subRoot)
                Next
            End If
            xmlDoc.Save(strFileName)
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:SaveThematicMap", ex, "", "unEd")
        End Try
    End Sub
    Private Function GetThematicMapRange(sTMR As structThematicMapRange, xmlDoc As XmlDocument) As XmlElement
        Dim xmlItem As XmlElement = xmlDoc.CreateElement("range_array_item")
        Dim xmlNode As XmlNode = xmlDoc.CreateElement("description")
        xmlNode.InnerText = sTMR.description
        xmlItem.AppendChild(xmlNode)
        xmlNode = xmlDoc.CreateElement("min_value")
        ' min_value and max_value use Double's ToString in the current culture, the culture that
        ' TryParse uses when reading them back.
        xmlNode.InnerText = sTMR.min_value.ToString()
        xmlItem.AppendChild(xmlNode)
        xmlNode = xmlDoc.CreateElement("max_value")
        xmlNode.InnerText = sTMR.max_value.ToString()
        xmlItem.AppendChild(xmlNode)
        xmlNode = xmlDoc.CreateElement("single_value")
        If sTMR.single_value IsNot Nothing Then
            xmlNode.InnerText = sTMR.single_value.ToString()
        Else
            xmlNode.InnerText = String.Empty
        End If
        xmlItem.AppendChild(xmlNode)
        ' The style element is omitted for a Nothing style. ReadThematicMapRange treats the
        ' missing element as Nothing, so the round trip keeps it.
        If sTMR.Style IsNot Nothing Then
            xmlNode = xmlDoc.CreateElement("style")
            xmlNode.InnerText = GetSemicolonSeparatedTextFromGraphicObjectStyle(sTMR.Style)
            xmlItem.AppendChild(xmlNode)
        End If
        Return xmlItem
    End Function
    ''' <summary>
    ''' Reads unEdEPSG.xml from the program folder into the parallel lists osrEPSGCodes and
    ''' osrEPSGNames. A code already in the list gets its name replaced at the same index; a new
    ''' code is appended to both lists, which keeps them aligned. Items whose epsg attribute is not
    ''' an integer are skipped, and a missing file leaves the lists as they are.
    ''' </summary>
    Friend Sub LoadListOfEPSG()
        Try
            Dim strFileName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "unEdEPSG.xml")
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(strFileName)
                Dim root As XmlNode = xmlDoc.DocumentElement
                If Not String.Equals(root.Name, "epsg_list") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_epsg_list_fail"), strFileName, vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Sub
                End If
                Dim nodeList As XmlNodeList = root.SelectNodes("item")
                If nodeList IsNot Nothing AndAlso nodeList.Count > 0 Then
                    Dim intEPSG As Integer = 0
                    Dim intIndex As Integer = 0
                    For i = 0 To nodeList.Count - 1
                        If Integer.TryParse(GetElementAttributeValue(nodeList(i), "epsg"), intEPSG) Then
                            If osrEPSGCodes.Contains(intEPSG) Then
                                intIndex = osrEPSGCodes.IndexOf(intEPSG)
                                osrEPSGNames(intIndex) = GetElementAttributeValue(nodeList(i), "name")
                            Else
                                osrEPSGCodes.Add(intEPSG)
                                osrEPSGNames.Add(GetElementAttributeValue(nodeList(i), "name"))
                            End If
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataXML:LoadListOfEPSG", ex, "", "unEd")
        End Try
    End Sub
End Module
