''' <summary>
''' Gathers the editor's shared state behind one object: loaded tables, rasters, datasets, plans,
''' thematic maps, the style library, licences, plugins, GDAL coordinate transformation, and the
''' main form's status bar, progress bar and cursor. Most members forward to module-level
''' collections such as objTables and objPlans or to helper modules. The object keeps no state of
''' its own apart from the main-form reference taken at construction and the last progress value.
''' Many lookups catch exceptions, log them through GlobalWriteError and return an empty list,
''' Nothing, -1 or String.Empty. Feature-level calls cast IFeature to clsFeature, so they need the
''' editor's own feature objects.
''' </summary>
Public Class unEdServis
  ''' <summary>
  ''' The main form is found once, at construction, and the status, progress, cursor, redraw, zoom,
  ''' highlight and list-refresh calls all go through it. If no form of that name was open, it stays
  ''' Nothing. SetCursor, ProgressValue, EndProgress, StatusValue and ClearStatus test it and then
  ''' do nothing.
  ''' </summary>
  Private _mFrm As unEdMDIForm
  Sub New()
    ' OpenForms is searched by form name, so the main form must already be open when this object
    ' is created; otherwise the lookup gives Nothing.
    _mFrm = My.Application.OpenForms("unEdMDIForm")
  End Sub
#Region "ApplicationInfo"

  '****************************************************************************
  'Podprogram: ActiveDirectory
  'Popis: property vrací nebo nastavuje cestu k aktivnímu adresáři
  '****************************************************************************
  Public Property ActiveDirectory() As String
    Get
      ' Reads and writes the shared ApplicationInfo directly, so a change made here is seen by
      ' every other reader of that path.
      Return ApplicationInfo.DirectoryPath
    End Get
    Set(ByVal Value As String)
      ApplicationInfo.DirectoryPath = Value
    End Set
  End Property
  '****************************************************************************
  'Podprogram: CreateHistoryRecords
  'Popis: property nastavuje (true, false) jestli ma program vytvaret zaznamu do historie (kvuli ladeni)
  '****************************************************************************
  Public Property CreateHistoryRecords() As Boolean
    'get=not IsReSetingHistory
    Get
      ' The flag is stored inverted, since IsReSetingHistory True means no records are made; for
      ' example, IsReSetingHistory = False reads back here as True.
      Return Not (unEdHistory.IsReSetingHistory)
    End Get
    'set = negace napr. pri hodnote false ==> pri Reset/Forward se nevytvari zaznamy do historie
    Set(ByVal Value As Boolean)
      unEdHistory.IsReSetingHistory = Not (Value)
    End Set
  End Property
  '****************************************************************************
  'Podprogram: GlobalStopRedrawing
  'Popis: property pro globální zastavení/povolení REDRAW pro všechny vyhledávací
  'grafické objekty a GraphicObjects (kvůli zrychlení, např. operace při ukládání či při načítání dat)
  '****************************************************************************
  Public Property GlobalStopRedrawing As Boolean
    Get
      ' The value lives in the shared bGlobalStopRedrawing flag, not in this object, so it is the
      ' same for every instance of this class.
      Return bGlobalStopRedrawing
    End Get
    Set(ByVal value As Boolean)
      bGlobalStopRedrawing = value
    End Set
  End Property

#End Region
#Region "Styles"
  '****************************************************************************
  'Podprogram: AddStyleTypeMark
  'Popis: pridani/update bodoveho symbolu do unEdStyle knihovny
  'Vstup: strName (string) - jmeno bodoveho symbolu
  '       f (Ifeature) - objekt, ktery slouzi jako vzor pro symbol
  '       bIsScalable (boolean) - informace, ze symbol je scalovatelny
  '****************************************************************************
  Public Sub AddStyleTypeMark(strName As String, f As TypeLib.IFeature, Optional bIsScalable As Boolean = False)
    Dim bIsNew As Boolean
    Dim m As sellaTia.Style.clsUnEdStyleMark
    Try
      bIsNew = True
      ' ContainsKey is only asked when the dictionary has entries; with an empty dictionary the
      ' mark counts as new by default.
      If objStyle.StyleMarks.Count > 0 Then bIsNew = Not (objStyle.StyleMarks.ContainsKey(strName))
      If (bIsNew) Then
        m = New sellaTia.Style.clsUnEdStyleMark
        m.Name = strName
      Else
        ' An existing mark with the same name is reused and updated in place rather than replaced
        ' by a fresh object.
        m = objStyle.StyleMarks(strName) 'replace style mark with the same name
      End If
      ' The mark is filled from the feature before it is added, so a new mark enters the library
      ' already set up.
      objStyle.UpdateUnEdStyleMarkByFeature(m, f, bIsScalable)
      If bIsNew Then
        objStyle.StyleMarks.Add(m.Name, m)
      Else
        ' Reassigning under the same key keeps the dictionary entry pointing at the updated
        ' object.
        objStyle.StyleMarks(m.Name) = m
      End If
    Catch ex As Exception
      ' Errors are logged and swallowed; a failure before the Add leaves the library without the
      ' new mark.
      GlobalWriteError("unEdServis:AddStyleTypeMark", ex, "", "unEd")
    End Try
  End Sub
  '****************************************************************************
  'Podprogram: AddStyleTypeLine
  'Popis: pridani cary do unEdStyle knihovny
  'Vstup: strName (string) - jmeno cary
  '       sPen (IPen) - struktura IPen predstavujici caru
  '****************************************************************************
  Public Sub AddStyleTypeLine(strName As String, sPen As TypeLib.IPen)
    Dim bIsNew As Boolean
    Dim l As sellaTia.Style.clsUnEdStyleLine
    Try
      bIsNew = True
      ' Unlike AddStyleTypeMark, a line whose name already exists is left untouched; only new
      ' names are added.
      If objStyle.StyleLines.Count > 0 Then bIsNew = Not (objStyle.StyleLines.ContainsKey(strName))
      If bIsNew Then
        l = New sellaTia.Style.clsUnEdStyleLine
        l.Name = strName
        ' The pen settings go through Copy into the line's own Pen object instead of storing the
        ' caller's sPen reference.
        l.Pen.Copy(sPen)
        objStyle.StyleLines.Add(l.Name, l)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:AddStyleTypeLine", ex, "", "unEd")
    End Try
  End Sub

#End Region
#Region "Selection"
  '****************************************************************************
  'Podprogram: ClearSelection
  '****************************************************************************
  Public Sub ClearSelection(table_name As String)
    Try
      ' An unknown table name is ignored without error.
      If objTables.ContainsKey(table_name) Then
        objTables(table_name).SetSelectedAllFeatures(False)
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:SelectFeature", ex, "", "unEd")
    End Try

  End Sub

  '****************************************************************************
  'Podprogram: Redraw
  'Popis: prekresleni mapy
  '****************************************************************************
  Public Sub Redraw()
    ' Status text and cursor are saved before the redraw and put back after it, so whatever the
    ' redraw leaves in the status bar and cursor is replaced by the values from before.
    Dim sStatus As String
    Dim s As Cursor
    'save current status value
    sStatus = GetStatus()
    s = GetCursor()
    _mFrm.PublicRedrawAll(0, Nothing)
    Me.StatusValue(sStatus)
    Me.SetCursor(s)
  End Sub
  '****************************************************************************
  'Podprogram: GetClosestDistance
  'Popis: vyhledani nejblizsiho objektu v tabulce table_name od bodu p
  '****************************************************************************
  Public Function GetClosestDistance(table_name As String, p As TypeLib.unEdPoint, min_dist As Double, ByRef pt As TypeLib.unEdPoint, ByRef index As Integer, Optional CheckJustPoints As Boolean = False) As Double
    If objTables.ContainsKey(table_name) Then
      ' The table's search gets min_dist as its starting limit and returns the new smallest
      ' distance; pt and index are filled through ByRef.
      min_dist = objTables(table_name).GetClosestDistance(p, min_dist, pt, index, CheckJustPoints)
    End If
    ' If the table is missing, the input min_dist comes back unchanged and pt and index keep the
    ' caller's values.
    Return min_dist
  End Function
#End Region
#Region "Feature"
  Public Function GetGraphicObject_DatabaseByteArray(ByRef position As Integer, byte_array() As Byte, GraphicObjectType As TypeLib.enumGraphicObjectType) As TypeLib.IGraphicObject
    ' position is passed ByRef, so the helper can move the caller's read offset within the byte
    ' array.
    Return unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(position, byte_array, GraphicObjectType)
  End Function
  Public Function GetGraphicObjectStyle_DatabaseByteArray(byte_array() As Byte) As TypeLib.IGraphicObjectStyle
    Return unEdFeatures.GetGraphicObjectStyleFromByteArray(byte_array)
  End Function

  '****************************************************************************
  'Podprogram: ShowFeatureProperties
  '****************************************************************************
  Public Sub ShowFeatureProperties(table_name As String, feature_index As Integer)
    ' Both selectors are set before FillPropertyGrid, so the grid is filled for this table and
    ' feature.
    unEdProperiesEditor.TableName = table_name
    unEdProperiesEditor.FeatureIndex = feature_index
    unEdProperiesEditor.FillPropertyGrid()
  End Sub
  Public Sub UpdatePropertyGrid()
    'solved refresh problem
    unEdProperiesEditor.ClearPropertyGrid()
    'refill
    unEdProperiesEditor.FillPropertyGrid()
  End Sub

  '****************************************************************************
  'Podprogram: HighlightFeature
  'Popis: obarveni jednoho vybraného objektu v tabulce table_name f. index feature_index 
  'pro ucely zvyrazneni objektu uzivateli
  '****************************************************************************
  Public Sub HighlightFeature(table_name As String, feature_index As Integer, Optional IsJustEdited As Boolean = False)
    Try
      If objTables.ContainsKey(table_name) Then
        ' Only indexes from 0 to Features.Count - 1 reach the form; with 5 features, for example,
        ' index 5 or -1 is ignored silently.
        If feature_index > -1 AndAlso feature_index < objTables(table_name).Features.Count Then
          _mFrm.PublicSetJustEditedObject(table_name, feature_index, IsJustEdited)
        End If
      End If

    Catch ex As Exception
      GlobalWriteError("unEdServis:HighlightFeature", ex, "", "unEd")
    End Try
  End Sub
  Public Sub ZoomToFeature(f As TypeLib.IFeature)
    Dim r As Rectangle 'in map coordinates

    If f IsNot Nothing Then
      ' Map extents are scaled by 100 and rounded by CInt to fit the integer Rectangle, so 1.5 map
      ' units becomes 150. Top takes Ymax and bottom takes Ymin.
      r = Rectangle.FromLTRB(CInt(100 * f.GraphicObject.Extends.Xmin), CInt(100 * f.GraphicObject.Extends.Ymax), CInt(100 * f.GraphicObject.Extends.Xmax), CInt(100 * f.GraphicObject.Extends.Ymin))
      _mFrm.SetZoomRect(r)
    End If
  End Sub
  Public Sub SwapFeatureConnections(f As TypeLib.IFeature)
    If f IsNot Nothing Then
      ' DirectCast requires a clsFeature instance; any other IFeature implementation raises
      ' InvalidCastException, and nothing here catches it. A Nothing feature is skipped.
      DirectCast(f, clsFeature).SwapConnections()
    End If
  End Sub
  Public Sub SetFeatureLength(f As TypeLib.IFeature, line_length As Single)
    If f IsNot Nothing Then
      ' A Nothing feature is ignored; otherwise the length is handed to the feature together with
      ' a fixed True flag.
      DirectCast(f, clsFeature).SetLineLength(line_length, True)
    End If
  End Sub
  Public Function GetFeatureObjectIDWithinGeocodingSnapTolerance(table_name As String, p As TypeLib.unEdPoint) As String
    ' An unknown table gives String.Empty rather than Nothing, so callers can test the length.
    If objTables.ContainsKey(table_name) Then
      Return objTables(table_name).GetObjectIDWithPointInGeocodingSnapTolerance(p)
    Else
      Return String.Empty
    End If
  End Function
  Public Function GetListOfUpstreamFeatures(f As TypeLib.IFeature) As List(Of TypeLib.IFeature)
    ' This and the three list queries below return Nothing, not an empty list, for a Nothing
    ' feature, so callers must test for Nothing before iterating.
    If f IsNot Nothing Then
      Return DirectCast(f, clsFeature).GetListOfUpstreamFeatures()
    Else
      Return Nothing
    End If
  End Function
  Public Function GetListOfDownstreamFeatures(f As TypeLib.IFeature) As List(Of TypeLib.IFeature)
    If f IsNot Nothing Then
      Return DirectCast(f, clsFeature).GetListOfDownstreamFeatures()
    Else
      Return Nothing
    End If
  End Function
  Public Function GetListOfNextUpstreamFeatures(f As TypeLib.IFeature) As List(Of TypeLib.IFeature)
    If f IsNot Nothing Then
      Return DirectCast(f, clsFeature).GetNextUpstreamFeatures()
    Else
      Return Nothing
    End If
  End Function
  Public Function GetListOfNextDownstreamFeatures(f As TypeLib.IFeature) As List(Of TypeLib.IFeature)
    If f IsNot Nothing Then
      Return DirectCast(f, clsFeature).GetNextDownstreamFeatures()
    Else
      Return Nothing
    End If
  End Function
  Public Sub UpdateListOfConnectedFeatures(f As TypeLib.IFeature)
    If f IsNot Nothing Then
      ' Connections are rebuilt from the connectivity rules with the fixed flags False and True.
      DirectCast(f, clsFeature).UpdateListOfConnectedFeatures_ByConnectivityRules(False, True)
    End If
  End Sub
  Public Function GetFeatureBuffer(f As TypeLib.IFeature, buffer_value As Single) As List(Of TypeLib.unEdPoint)
    ' f is used without a check, so a Nothing feature raises NullReferenceException. The buffer is
    ' built from the feature's vertexes and geometry type at the given distance.
    Return unEdMath.CreateBufferVertexes(f.GraphicObject.Vertexes, f.GraphicObject.Type, buffer_value)
  End Function
#End Region

#Region "Tables"

  '****************************************************************************
  'Podprogram: GetListOfTableNames
  'Popis: vrací do list of strings seznam názvů všech tabulek
  '****************************************************************************
  Public Function GetListOfTableNames() As List(Of String)
    Dim ListOfData As New List(Of String)

    Try
      'first list all tables
      If objTables.Count > 0 Then
        ' Names come in the dictionary's enumeration order, and an empty objTables gives an empty
        ' list.
        For Each t As KeyValuePair(Of String, clsFeatureTable) In objTables
          ListOfData.Add(t.Key)
        Next
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfTableNames", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  '****************************************************************************
  'Podprogram: GetListOfFeatureTableNames
  'Popis: vrací seznam názvů objektových tabulek načtených v projektu
  '****************************************************************************
  Public Function GetListOfFeatureTableNames() As List(Of String)
    Dim ListOfData As New List(Of String)

    Try
      'first list all tables
      If objTables.Count > 0 Then
        For Each t As KeyValuePair(Of String, clsFeatureTable) In objTables
          ' Tables of type ftNonSpatial are not feature tables and are left out.
          If objTables(t.Key).FeatureType <> TypeLib.enumFeatureType.ftNonSpatial Then
            ListOfData.Add(t.Key)
          End If
        Next
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfFeatureTableNamesInPlan", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  '****************************************************************************
  'Podprogram: GetListOfSystemFeatureTableNames
  'Popis: vrací seznam názvů systémových objektových tabulek načtených v projektu
  '       nebo pri zadanem system_dataset_name jen ty v danem datasetu
  '****************************************************************************
  Public Function GetListOfSystemFeatureTableNames(Optional system_dataset_name As String = "") As List(Of String)
    Dim ListOfData As New List(Of String)

    Try
      'first list all tables
      If objTables.Count > 0 Then
        For Each t As KeyValuePair(Of String, clsFeatureTable) In objTables
          ' Only system tables are considered; the dataset filter applies after that, and only
          ' when a name was given, so the default empty string lists every system table.
          If unEdFeatures.IsSystemFeatureTable(t.Key) Then
            If system_dataset_name.Length > 0 Then
              'check dataset
              If String.Equals(t.Value.DataSet, system_dataset_name) Then
                ListOfData.Add(t.Key)
              End If
            Else
              ListOfData.Add(t.Key)
            End If
          End If
        Next
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfSystemFeatureTableNames", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  Public Function GetListOfTableAttributes(TableName As String, Optional JustNumeric As Boolean = False) As List(Of String)
    Dim ListOfData As New List(Of String)
    Dim columns As DataColumnCollection
    Dim i As Integer
    Dim accepted_column As Boolean

    Try
      'first list all tables
      If objTables.Count > 0 AndAlso objTables.ContainsKey(TableName) Then
        columns = objTables(TableName).DataTable.Columns
        If columns.Count > 0 Then
          For i = 0 To columns.Count - 1
            accepted_column = True
            'only objtype
            If unEdSystemColumns.Contains(columns(i).ColumnName) Then
              accepted_column = False
            End If
            'pouze datovy typy, ktere jde cist
            If accepted_column AndAlso columns(i).DataType Is GetType(Byte()) Then
              accepted_column = False
            End If
            'default only numeric
            If accepted_column AndAlso JustNumeric Then
              'only numeric data types
              If columns(i).DataType Is GetType(Boolean) Then accepted_column = False
              If columns(i).DataType Is GetType(Byte) Then accepted_column = False
              If columns(i).DataType Is GetType(Char) Then accepted_column = False
              If columns(i).DataType Is GetType(DateTime) Then accepted_column = False
              If columns(i).DataType Is GetType(SByte) Then accepted_column = False
              If columns(i).DataType Is GetType(String) Then accepted_column = False
              If columns(i).DataType Is GetType(TimeSpan) Then accepted_column = False
            End If

            If accepted_column Then
              ListOfData.Add(columns(i).ColumnName)
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfTableAttributes", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  Public Function GetListOfThematicMapNamesDefinedForTable(TableName As String) As List(Of String)
    Dim ListOfData As New List(Of String)
    Dim i As Integer
    Try
      If objTables.Count > 0 AndAlso objTables.ContainsKey(TableName) Then
        ' Maps are matched on their source table with an ordinal comparison. The table must also
        ' be loaded in objTables; otherwise nothing is listed, even if maps name it.
        If Not objThematicMaps Is Nothing Then
          If objThematicMaps.Count > 0 Then
            For i = 0 To objThematicMaps.Count - 1
              If String.Equals(objThematicMaps.Item(i).src_table, TableName) Then
                ListOfData.Add(objThematicMaps.Item(i).name)
              End If
            Next
          End If
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfThematicMapNamesDefinedForTable", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function

  '****************************************************************************
  'Podprogram: AddTable
  '****************************************************************************
  Public Sub AddTable(sT As TypeLib.IFeatureTable)
    Dim sOldStatus As String
    Dim nOldProgress As Integer

    ' Status text and progress are captured first so the Finally block can restore them whether
    ' the add succeeds or fails.
    sOldStatus = _mFrm.status.Text
    nOldProgress = Me._mProgressBarValue
    Try
      ' A table that is already a clsFeatureTable is stored as it is; any other IFeatureTable is
      ' translated into a new internal table.
      If TypeOf (sT) Is clsFeatureTable Then
        'predpokladam, ze jiz je nastaveno vse
        While objTables.ContainsKey(sT.Name)
          sT.Name &= "_" & System.DateTime.Now.Hour.ToString & System.DateTime.Now.Minute.ToString & System.DateTime.Now.Second.ToString
        End While
        objTables.Add(sT.Name, sT)
      Else
        ' An empty name skips the import, but the data list is still refreshed.
        If sT.Name.Length > 0 Then
          Me.StatusValue("Translating imported data ...")
          Me.ProgressValue(0)
          Dim t As TypeLib.IFeatureTable
          ' The new table is created from the foreign table's name and feature type, and Copy then
          ' brings its contents across.
          t = GetNewTable(sT.Name, sT.FeatureType, True)
          t.Copy(sT)
          ' No rename happens in this branch, so an existing name makes Dictionary.Add throw; the
          ' error is logged and the table is not added.
          objTables.Add(t.Name, t)
        End If
      End If
      ' The form's data list is refreshed after either branch completes without an exception.
      _mFrm.RefreshListOfData()
    Catch ex As Exception
      GlobalWriteError("unEdServis:AddTable", ex, "", "unEd")
    Finally
      ' Restoring through StatusValue and ProgressValue also refreshes the status strip.
      ' ProgressValue skips the update when the value already matches.
      Me.StatusValue(sOldStatus)
      Me.ProgressValue(nOldProgress)
    End Try

  End Sub
  '****************************************************************************
  'Podprogram: Table
  'Popis: vrací/nastavuje objekt dane tabulky
  '****************************************************************************
  Public Property Table(TableName As String) As TypeLib.IFeatureTable
    Get
      Dim t As TypeLib.IFeatureTable = Nothing
      Try
        ' An unknown name gives Nothing rather than an exception.
        If objTables.ContainsKey(TableName) Then
          t = objTables(TableName)
        End If
      Catch ex As Exception
        GlobalWriteError("unEdServis:Table:Get", ex, "", "unEd")
      End Try
      Return t
    End Get
    Set(ByVal value As TypeLib.IFeatureTable)
      Try
        If TypeOf (value) Is clsFeatureTable Then
          ' A clsFeatureTable is stored under the TableName key, adding a new entry or replacing
          ' the old one; its own Name is not compared with the key.
          objTables(TableName) = value
        Else
          ' Any other implementation is accepted only in place of a loaded table with the same
          ' Name: the old entry is removed and AddTable copies the value into a new internal
          ' table. If the name is not present, the set does nothing, and a Nothing value raises
          ' inside the Try and is logged.
          If value.Name.Length > 0 AndAlso objTables.ContainsKey(value.Name) Then
            objTables.Remove(value.Name)
            Me.AddTable(value)
          End If
        End If

      Catch ex As Exception
        GlobalWriteError("unEdServis:Table:Set", ex, "", "unEd")
      End Try
    End Set
  End Property
  '****************************************************************************
  'Podprogram: Tables
  'Popis: vraci dictionary vsech tabulek v projektu podle jejich jmena
  '****************************************************************************
  Public ReadOnly Property Tables As Dictionary(Of String, TypeLib.IFeatureTable)
    Get
      ' A new dictionary is built on every read, so adding or removing entries in the result does
      ' not change objTables.
      Dim iDict As New Dictionary(Of String, TypeLib.IFeatureTable)
      Try
        If objTables.Count > 0 Then
          For Each objTable As KeyValuePair(Of String, clsFeatureTable) In objTables
            iDict.Add(objTable.Key, objTable.Value)
          Next
        End If
      Catch ex As Exception
        GlobalWriteError("unEdServis:Tables:Get", ex, "", "unEd")
      End Try
      Return iDict
    End Get
  End Property

  Public Sub AddRaster(FileName As String, UpperLeftCorner As TypeLib.unEdPoint, LowerRightCorner As TypeLib.unEdPoint)
    Try
      ' The file information supplies the name of the new raster entry.
      Dim fiNew As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FileName)
      Dim objRstr As New unEdGDALRaster
      With objRstr
        .DataSourceFileName = FileName
        .Name = fiNew.Name 'leave file extension
        ' Spaces become underscores, so "my map.tif" is named "my_map.tif". A second raster with
        ' the same resulting name makes the Add below throw; the error is logged and the list is
        ' not refreshed.
        If .Name.Contains(" ") Then
          .Name = .Name.Replace(" ", "_")
        End If
        ' Loading first sets the default extents, and the two corner assignments after it then set
        ' the caller's corners.
        .LoadRasterFile() 'default extents
        .UpperLeftCorner = UpperLeftCorner
        .LowerRightCorner = LowerRightCorner
      End With
      'add raster
      objRasters.Add(objRstr.Name, objRstr)
      _mFrm.RefreshListOfData()
    Catch ex As Exception
      GlobalWriteError("unEdServis:AddRaster", ex, "", "unEd")
    End Try
  End Sub
#End Region
#Region "TableIn"
  Public Sub GetRelationDefinitionForFeatureTableSubType(ByVal TableName As String, ByRef RelatedTable As String, ByRef ValueColumn As String, ByRef DescriptionColumn As String)
    ' The relation is looked up under the fixed key SUB_TYPE.
    Dim struct As structDataRelations = unEdFeatures.GetDataRelation(TableName, "SUB_TYPE")
    ' The ByRef outputs are written only when the relation's source table matches the requested
    ' table; otherwise the caller's values stay as they were.
    If String.Equals(struct.src_table, TableName) Then
      RelatedTable = struct.rel_table
      ValueColumn = struct.rel_column
      DescriptionColumn = struct.show_column
    End If
  End Sub
  Public Function GetDictionaryOfFeatureTableSubTypes(ByVal TableName As String) As Dictionary(Of Integer, String)
    Return unEdFeatures.GetDictOfSubTypes(TableName)
  End Function

  Public Sub AddDataset(DatasetName As String)
    Try
      Dim ds As structDatasets

      ' A name that is already present, by ordinal comparison, makes the method return with no
      ' change and no refresh.
      For Each d As structDatasets In objDatasets
        If String.Equals(d.name, DatasetName) Then
          Exit Sub
        End If
      Next
      'Struktura pro data
      ds = New structDatasets
      ds.name = DatasetName
      objDatasets.Add(ds)
      _mFrm.RefreshListOfData()
    Catch ex As Exception
      GlobalWriteError("unEdServis:AddDataset", ex, "", "unEd")
    End Try
  End Sub

  Public ReadOnly Property DataSets() As String()
    Get
      Dim i As Integer
      ' The getter fills the property's implicit return variable. With no datasets, ReDim to -1
      ' gives an empty array rather than Nothing.
      If objDataSets.Count > 0 Then
        ReDim DataSets(objDataSets.Count - 1)
        For i = 0 To objDataSets.Count - 1
          DataSets(i) = objDataSets.Item(i).name
        Next
      Else
        ReDim DataSets(-1)
      End If
    End Get
  End Property

#End Region

#Region "Plans"
  Public Function GetListOfPlanNames() As List(Of String)
    Dim ListOfData As New List(Of String)

    Try
      'first list all plans
      If objPlans.Count > 0 Then
        ' Plan names come in the dictionary's enumeration order; with no plans the list is empty.
        For Each p As KeyValuePair(Of String, unEdPlan) In objPlans
          ListOfData.Add(p.Key)
        Next
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfPlanNames", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function

  Public Function GetListOfFeatureTableNamesInPlan(plan_name As String) As List(Of String)
    Dim ListOfData As New List(Of String)
    Try
      'first list all tables defined in plan
      If objPlans.ContainsKey(plan_name) Then
        ' Only canvas entries marked Show and accepted by IsSystemFeatureTable are listed, in
        ' canvas order; an unknown plan gives an empty list.
        If objPlans(plan_name).Canvas.Tables.Count > 0 Then
          For i As Integer = 0 To objPlans(plan_name).Canvas.Tables.Count - 1
            If objPlans(plan_name).Canvas.Tables.Item(i).Show Then
              'omezereni jen pro systemove tabulky
              If unEdFeatures.IsSystemFeatureTable(objPlans(plan_name).Canvas.Tables.Item(i).Name) Then
                ListOfData.Add(objPlans(plan_name).Canvas.Tables.Item(i).Name)
              End If
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfFeatureTableNamesInPlan", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  Public Function GetListOfTableNamesInPlan(plan_name As String) As List(Of String)
    Dim ListOfData As New List(Of String)
    Try
      'first list all tables defined in plan
      If objPlans.ContainsKey(plan_name) Then
        If objPlans(plan_name).Canvas.Tables.Count > 0 Then
          For i As Integer = 0 To objPlans(plan_name).Canvas.Tables.Count - 1
            If objPlans(plan_name).Canvas.Tables.Item(i).Show Then
              ' Shown canvas entries are kept only if the table is actually loaded in objTables.
              If objTables.ContainsKey(objPlans(plan_name).Canvas.Tables.Item(i).Name) Then
                ListOfData.Add(objPlans(plan_name).Canvas.Tables.Item(i).Name)
              End If
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetListOfTableNamesInPlan", ex, "", "unEd")
    End Try

    Return ListOfData
  End Function
  Public Function GetTableInPlan_DrawAsDefault(plan_name As String, table_name As String) As Boolean
    Dim bReturn As Boolean = False
    Try
      'find in plan definition table by name
      If objPlans.ContainsKey(plan_name) Then
        If objPlans(plan_name).Canvas.Tables.Count > 0 Then
          For i As Integer = 0 To objPlans(plan_name).Canvas.Tables.Count - 1
            ' The first canvas entry with this name decides the result and returns at once. No
            ' entry, or an unknown plan, gives False.
            If String.Equals(objPlans(plan_name).Canvas.Tables.Item(i).Name, table_name) Then
              ' System tables always give False here; other tables give the inverse of
              ' DrawAsDefault, so DrawAsDefault False returns True.
              If unEdFeatures.IsSystemFeatureTable(table_name) Then
                bReturn = False
              Else
                bReturn = Not (objPlans(plan_name).Canvas.Tables.Item(i).DrawAsDefault) 'horizontalni vykresleni je kvuli ostatnim default False pro nactene tabulky, ale je default True pro systemove datove
              End If
              Return bReturn
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetTableInPlan_DrawAsDefault", ex, "", "unEd")
    End Try
    Return bReturn
  End Function
  Public Function GetTableInPlan_ThematicMapName(plan_name As String, table_name As String) As String
    Dim sReturn As String = String.Empty
    Try
      'find in plan definition table by name
      If objPlans.ContainsKey(plan_name) Then
        If objPlans(plan_name).Canvas.Tables.Count > 0 Then
          For i As Integer = 0 To objPlans(plan_name).Canvas.Tables.Count - 1
            ' Unlike the function above, this loop does not stop at a match, so with duplicate
            ' entries the last one's map name wins; no match gives String.Empty.
            If String.Equals(objPlans(plan_name).Canvas.Tables.Item(i).Name, table_name) Then
              sReturn = objPlans(plan_name).Canvas.Tables.Item(i).ThematicMapName
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("unEdServis:GetTableInPlan_ThematicMapName", ex, "", "unEd")
    End Try
    Return sReturn
  End Function
#End Region

#Region "ThematicMaps"
  Public Function GetThemaMapIndex(thematic_map_name As String, table_name As String) As Integer
    Dim iIndexReturn As Integer = -1
    Dim tm As structThematicMap
    If Not objThematicMaps Is Nothing Then
      If objThematicMaps.Count > 0 Then
        For i As Integer = 0 To objThematicMaps.Count - 1
          tm = objThematicMaps.Item(i)
          ' Both the map name and the source table must match ordinally; the first match's
          ' position is returned, otherwise -1.
          If String.Equals(tm.name, thematic_map_name) AndAlso String.Equals(tm.src_table, table_name) Then
            iIndexReturn = i
            Exit For
          End If
        Next
      End If
    End If
    Return iIndexReturn
  End Function
  Public Function GetFeatureThemaStyle(f As TypeLib.IFeature, thematic_map_index As Integer) As TypeLib.IGraphicObjectStyle
    ' The index must be below the number of thematic maps; otherwise, or for a Nothing feature,
    ' the result is Nothing.
    If f IsNot Nothing AndAlso Not objThematicMaps Is Nothing AndAlso objThematicMaps.Count > thematic_map_index Then
      Return DirectCast(f, clsFeature).GetThemaStyle(thematic_map_index)
    Else
      Return Nothing
    End If
  End Function
  Public Function GetFeatureSubTypeStyle(f As TypeLib.IFeature) As TypeLib.IGraphicObjectStyle
    Dim dictStyle As Dictionary(Of String, TypeLib.IGraphicObjectStyle)
    If Not f Is Nothing AndAlso Not f.Parent Is Nothing Then
      If Not objTables Is Nothing AndAlso objTables.ContainsKey(f.Parent.Name) Then
        ' Styles come from the loaded table named by the feature's parent and are keyed by the
        ' sub-type's string form, so SubType 3 uses the key "3". Any miss gives Nothing.
        dictStyle = objTables.Item(f.Parent.Name).GetSubTypeStyles()
        If Not dictStyle Is Nothing AndAlso dictStyle.Count > 0 Then
          If dictStyle.ContainsKey(f.SubType.ToString) Then
            Return dictStyle.Item(f.SubType.ToString)
          End If
        End If
      End If
    End If
    Return Nothing
  End Function
#End Region
#Region "Styles"
  Public Function GetUnEdStyle_StyleMarks() As Dictionary(Of String, Style.clsUnEdStyleMark)
    ' The library's own dictionaries are returned, not copies, so changes made through them alter
    ' the shared style library.
    Return unEdDeclare.objStyle.StyleMarks
  End Function
  Public Function GetUnEdStyle_StyleLines() As Dictionary(Of String, Style.clsUnEdStyleLine)
    Return unEdDeclare.objStyle.StyleLines
  End Function
#End Region
#Region "Language"
  Public Function GetLanguageMark() As String
    If unEdDeclare.ApplicationInfo.Language.Length > 0 Then
      ' The mark is the text between "LNG-" and ".XML" in upper case. For "lng-en.xml", i is 0 and
      ' ii is 6, so the length is 6 - 0 - 4 = 2 and the result is "EN".
      Dim i As Integer = unEdDeclare.ApplicationInfo.Language.ToUpper.IndexOf("LNG-")
      Dim ii As Integer = unEdDeclare.ApplicationInfo.Language.ToUpper.IndexOf(".XML")
      ' A missing marker, or nothing between the two markers as in "LNG-.XML", falls back to CS.
      If i > -1 AndAlso ii > -1 AndAlso ii - i - 4 > 0 Then
        Return unEdDeclare.ApplicationInfo.Language.ToUpper.Substring(i + 4, ii - i - 4)
      End If
    End If
    Return "CS" 'default language mark
  End Function
  Public Function GetLanguageCorrectTextOfItem(key_string As String) As String
    Return UpdateLanguageOfItem(key_string)
  End Function
#End Region

#Region "_mFrm"
  Public Function GetMainForm() As Form
    Return _mFrm
  End Function
  Public Function GetMainDockPanel() As WeifenLuo.WinFormsUI.Docking.DockPanel
    Return _mFrm.dockPanel
  End Function
  Public Function GetProjectName() As String
    Return unEdDeclare.ApplicationInfo.ProjectName
  End Function
  Public Function GetApplicationName() As String
    Return unEdDeclare.ApplicationInfo.ProductName
  End Function
  Public Function GetProjectModelType() As Integer
    Return CInt(unEdDeclare.ProjectInfo.Model)
  End Function
  Public Function IsModuleLicenced(module_licence_id As Integer) As Boolean
    If Not unEdDeclare.ListOfLicencedModules Is Nothing Then
      ' Admin mode grants every module, but only once the licence list exists; a Nothing list
      ' returns False even for admin.
      If bAdmin Then
        Return True
      End If
      ' Otherwise a module counts as licensed only when bHaspKey is set and its ID appears in the
      ' list.
      If bHaspKey AndAlso unEdDeclare.ListOfLicencedModules.Count > 0 Then
        For i As Integer = 0 To unEdDeclare.ListOfLicencedModules.Count - 1
          If unEdDeclare.ListOfLicencedModules(i).ID = module_licence_id Then
            Return True
          End If
        Next
      End If
    End If
    Return False
  End Function
  Public Function IsAdminOn() As Boolean
    Return bAdmin
  End Function
  Public Function MouseUpShiftKeyShowProperties() As Boolean
    Return unEdDeclare.bMouseUpShiftKeyShowProperties
  End Function
  Public Function GetDirectoryName_SpecialFolderApplicationData() As String
    Return unEdDeclare.SpecialFolderApplicationData
  End Function
  Public Function GetDirectoryName_SpecialFolderMyDocuments() As String
    Return unEdDeclare.SpecialFolderMyDocuments
  End Function

#End Region
#Region "Object factory"
  Public Function GetObjectFactory() As TypeLib.IObjectFactory
    Return objFactory
  End Function
#End Region
#Region "PlugIns"
  Public Function GetPlugIn(name As String) As TypeLib.IPlugin
    ' The first plugin whose AssemblyName matches exactly, ordinal and case-sensitive, is
    ' returned; no match or an empty list gives Nothing.
    If ListOfPlugins.Count > 0 Then
      Dim objReturn As TypeLib.IPlugin = Nothing
      For i As Integer = 0 To ListOfPlugins.Count - 1
        If ListOfPlugins.Item(i).AssemblyName.Equals(name) Then
          objReturn = ListOfPlugins.Item(i)
          Exit For
        End If
      Next
      Return objReturn
    Else
      Return Nothing
    End If
  End Function
#End Region
#Region "Gdal"
  Public Function IsGdalUsable() As Boolean
    Return unEdDeclare.bGDALUsable
  End Function
  Public Sub SetSpatialReferenceAndCoordinateTransformation(sourceEPSG As Integer, targetEPSG As Integer)
    ' Both EPSG codes go to the helper in one call; the two point transforms below take no codes
    ' of their own, so this must be called before them.
    unEdGDALGeom.SetCoordinateTransformation(sourceEPSG, targetEPSG)
  End Sub
  Public Function TransformCoordinatesOfPoint_FromSourceToTarget(ByRef InOutPoint As TypeLib.unEdPoint) As Boolean
    ' The point is changed in place through ByRef, and the helper's Boolean result is passed back
    ' as it is.
    Return unEdGDALGeom.TransformPointCoordinates_FromSourceToTarget(InOutPoint)
  End Function
  Public Function TransformCoordinatesOfPoint_FromTargetToSource(ByRef InOutPoint As TypeLib.unEdPoint) As Boolean
    Return unEdGDALGeom.TransformPointCoordinates_FromTargetToSource(InOutPoint)
  End Function
#End Region
#Region "Cursor"
  '****************************************************************************
  'Podprogram: SetCursor
  'Popis: nastaveni kurzoru
  '****************************************************************************
  Public Sub SetCursor(c As Cursor)
    If _mFrm IsNot Nothing Then
      _mFrm.Cursor = c
      ' DoEvents lets pending messages run, so the new cursor shows before the caller's work
      ' continues.
      Application.DoEvents()
    End If
  End Sub
  '****************************************************************************
  'Podprogram: GetCursor
  'Popis: zjisteni aktualni podoby kurzoru
  'Vystup: Cursor
  '****************************************************************************
  Private Function GetCursor() As Cursor
    Return _mFrm.Cursor
  End Function
#End Region
#Region "Progress"
  '****************************************************************************
  'promenna: _mProgressBarValue
  'Popis: obsahuje hodnotu procentualniho vyjadreni v progress baru
  '****************************************************************************
  Private _mProgressBarValue As Integer = 0

  '****************************************************************************
  'Podprogram: StartProgress
  'Popis:     nastavi vychozi hodnoty pro progress bar
  '****************************************************************************
  Public Sub StartProgress()
    'vychozi hodnota
    _mProgressBarValue = 0
    ' The bar is shown at 0 with the wait cursor set. This pairs with EndProgress, which hides the
    ' bar and restores the default cursor.
    _mFrm.progress.Visible = True
    _mFrm.progress.Value = _mProgressBarValue
    'refresh progress bar, jinak se ponekud po malych hodnotach aktualizuje
    _mFrm.StatusStrip.Refresh()
    _mFrm.Cursor = Cursors.WaitCursor
    Application.DoEvents()
  End Sub

  '****************************************************************************
  'Podprogram: ProgressValue
  'Popis:     aktualizuje hodnotu na progress baru
  'Vstup:     pvalue - hodnota progress baru pozadovana
  'Vystup:    zmeni se hodnota progress baru oproti puvodni, jinak nedela nic
  '****************************************************************************
  Public Sub ProgressValue(ByVal pValue As Integer)
    'snizime pocet aktualizaci indikatoru
    If _mProgressBarValue = pValue OrElse _mFrm Is Nothing Then Exit Sub

    'overeni rozsahu pvalue a uprava pokud mimo
    If pValue < _mFrm.progress.Minimum Then
      ' Out-of-range values are clamped to the bar's limits; if the range is 0 to 100, for
      ' example, 120 becomes 100 and -5 becomes 0.
      pValue = _mFrm.progress.Minimum
    End If
    If pValue > _mFrm.progress.Maximum Then
      pValue = _mFrm.progress.Maximum
    End If

    'ukladam hodnotu pvalue
    If _mProgressBarValue <> pValue Then
      ' The comparison is repeated after clamping, so a clamped value equal to the stored one
      ' causes no update.
      _mProgressBarValue = pValue
      _mFrm.progress.Value = _mProgressBarValue
      _mFrm.StatusStrip.Refresh()
      'snizeni poctu aktualizaci
      If CType(_mProgressBarValue / 10, Integer) * 10 = _mProgressBarValue Then
        Application.DoEvents()
      End If
    End If
  End Sub

  '****************************************************************************
  'Podprogram: EndProgress
  'Popis:     nastavi vychozi hodnoty pro progress bar
  '****************************************************************************
  Public Sub EndProgress()
    If _mFrm IsNot Nothing Then
      ' The stored value is reset to 0, so later ProgressValue calls compare against a known
      ' value.
      _mProgressBarValue = 0
      _mFrm.progress.Visible = False
      _mFrm.progress.Value = _mProgressBarValue
      _mFrm.Cursor = Cursors.Default
      Application.DoEvents()
    End If
  End Sub
#End Region
#Region "Status"
  '****************************************************************************
  'Podprogram: StatusValue
  'Vstup: sValue - text do stavoveho radku
  '****************************************************************************
  Public Sub StatusValue(ByVal sValue As String)
    If _mFrm IsNot Nothing Then
      ' Refresh and DoEvents make the text appear at once, even while the caller keeps the UI
      ' thread busy.
      _mFrm.status.Text = sValue
      _mFrm.StatusStrip.Refresh()
      Application.DoEvents()
    End If
  End Sub
  '****************************************************************************
  'Podprogram: GetStatus
  'Popis: zjisteni stavu statusu
  'Vystup: String
  '****************************************************************************
  Private Function GetStatus() As String
    ' Used by Redraw to save the status text before the redraw.
    Return _mFrm.status.Text
  End Function
  '****************************************************************************
  'Podprogram: ClearStatus
  '****************************************************************************
  Public Sub ClearStatus()
    If _mFrm Is Nothing Then Exit Sub
    _mFrm.Cursor = Cursors.Default
    ' The ready text comes from the language lookup, so it follows the current language.
    StatusValue(UpdateLanguageOfItem("unEd.status.ready"))
    Application.DoEvents()
  End Sub
#End Region
  '****************************************************************************
  'Podprogram: ReportError
  'Popis:     exception handling
  'Vstup:     AssemblyName as string, procedure name as string, ex as exception
  '****************************************************************************
  Public Sub ReportError(ByVal AssemblyName As String, ByVal ProcedureName As String, ByVal ex As Exception, Optional ByVal AddInfo As String = "")
    ' Arguments are reordered into GlobalWriteError's order: procedure, exception, extra info,
    ' then assembly.
    GlobalWriteError(ProcedureName, ex, AddInfo, AssemblyName)
  End Sub
End Class
