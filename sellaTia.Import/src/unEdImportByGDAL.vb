' Imports vector files through the GDAL/OGR bindings into the application's feature tables.
' GeneralVectorDriverFileOpen sets the DXF driver options, opens the file read-only and lets the
' user pick layers when there are several. It then hands each layer to ReadFeaturesFromLayer,
' which prepares a non-spatial table plus point, text, polyline and polygon tables, mirrors the
' layer's fields as columns and reads every feature. Attributes become a column-name-to-value
' dictionary, and each simple geometry, including each part of a collection, becomes a graphic
' object routed to the table of its graphic type. OGR feature style strings (PEN, BRUSH, SYMBOL,
' LABEL) are cut apart by small string helpers and applied to the new object's pen, brush, symbol
' or font, with sizes converted between units by way of meters; settings, factories and the target
' table collection all come from unEdImportMain.
Imports System.IO
Imports OSGeo
Imports OSGeo.OGR
Imports OSGeo.GDAL
Imports sellaTia.TypeLib
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing

''' <summary>
''' The module keeps no fields of its own, so all state shared between calls lives in unEdImportMain
''' and in the table objects passed from one routine to the next.
''' </summary>
Module unEdImportByGDAL

#Region "GENERAL FOR VECTOR FILES"

    ' --------------------------------------------------------------------------------
    ' Open file as datasource and start iterating through layers.
    ' --------------------------------------------------------------------------------
    Friend Function GeneralVectorDriverFileOpen( _
                    ByVal pszFilename As String, _
                    ByVal dstType As enumDataSourceType, _
                    ByVal boolIsNewFeatureTable As Boolean) _
                    As Integer
        ' ---------------------------------------------------------------------
        If unEdImportMain.unEdService.IsGdalUsable = False Then Exit Function
        ' ---------------------------------------------------------------------
        SetConfigOptions()
        ' Open datasource.
        Dim ogr_dataSource As OSGeo.OGR.DataSource = OSGeo.OGR.Ogr.Open(pszFilename, 0)
        ' ---------------------------------------------------------------------
        If ogr_dataSource Is Nothing OrElse _
           ogr_dataSource.GetDriver Is Nothing Then Exit Function
        ' ---------------------------------------------------------------------
        Dim layerCount As Integer = ogr_dataSource.GetLayerCount
        ' Reaching this point means GDAL is usable and the file opened with a driver; otherwise
        ' the function has already exited without importing anything, and a source with zero
        ' layers also imports nothing.
        If layerCount > 0 Then
            ' Get layers.
            layerCount -= 1
            ' If have multiple layers let user choose which to import
            Dim ogr_layer As OSGeo.OGR.Layer = Nothing
            ' layerCount now holds the last layer index, so a value above zero means at least two
            ' layers. For example three layers give 2 here, the loops run from 0 to 2 and the user
            ' is asked; a single layer gives 0 and is read directly without a dialog.
            If layerCount > 0 Then
                ' More than one layer - ask user for selection.
                Dim selectedLayerNames As List(Of String) = Nothing
                ' The dialog lists every layer as "name; geometry type" so that the chosen entries
                ' can later be turned back into layer names.
                Dim importList As unEdImportList = New unEdImportList
                importList.Text = unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.select_tables_to_import")
                ' MultiSimple selection lets the user toggle several layers on and off by
                ' clicking, so any subset, including none, can come back.
                importList.ListString_Init(SelectionMode.MultiSimple)
                ' ----------------------------------------------------------- 
                For i As Integer = 0 To layerCount
                    ogr_layer = ogr_dataSource.GetLayerByIndex(i)
                    ' Layers that cannot be fetched are left out of the list, which is why the
                    ' selection is resolved by name below rather than by list position.
                    If ogr_layer IsNot Nothing Then
                        importList.ListString_AddValue( _
                            String.Format("{0}; {1}", ogr_layer.GetName, ogr_layer.GetGeomType.ToString))
                    End If
                Next
                ' Show list.
                importList.ShowDialog()
                ' Only an OK result produces a selection; any other result leaves
                ' selectedLayerNames as Nothing, and no layer is read.
                If importList.DialogResult = DialogResult.OK Then
                    selectedLayerNames = importList.GetListOfSelectedItems
                End If
                ' The dialog is closed and disposed before any layer is read, so reading does not
                ' depend on the form staying alive.
                importList.Close()
                importList.Dispose()
                ' -----------------------------------------------------------
                ' Read selected layers.
                If selectedLayerNames IsNot Nothing Then
                    ' User selected layers.
                    For i As Integer = 0 To selectedLayerNames.Count - 1
                        ' The layer name is taken as the text before the first ";" of the entry,
                        ' e.g. "roads; wkbLineString" gives "roads", and the layer is then looked
                        ' up by that name.
                        ogr_layer = ogr_dataSource.GetLayerByName(selectedLayerNames.Item(i).Substring(0, selectedLayerNames.Item(i).IndexOf(";")))
                        If ogr_layer IsNot Nothing Then
                            ReadFeaturesFromLayer(ogr_layer, pszFilename, dstType, boolIsNewFeatureTable)
                        End If
                    Next
                Else
                    ' In case of cancel, no layers will be read.
                End If
            Else
                ' Read all layers.
                For i As Integer = 0 To layerCount
                    ' With only one layer no choice is offered; the loop runs once, for index 0.
                    ogr_layer = ogr_dataSource.GetLayerByIndex(i)
                    If ogr_layer IsNot Nothing Then
                        ReadFeaturesFromLayer(ogr_layer, pszFilename, dstType, boolIsNewFeatureTable)
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' GDAL configuration options are process-wide and the DXF driver reads them when it opens a
    ''' file, so this must run before Ogr.Open. The encoding comes straight from unEdImportMain, and
    ''' the two Boolean settings are passed as the strings "TRUE" or "FALSE".
    ''' </summary>
    Private Sub SetConfigOptions()
        OSGeo.GDAL.Gdal.SetConfigOption("DXF_ENCODING", unEdImportMain.GDAL_DXF_EncodingPageName)
        If unEdImportMain.GDAL_DXF_TranslateEscapeSequences = True Then
            OSGeo.GDAL.Gdal.SetConfigOption("DXF_TRANSLATE_ESCAPE_SEQUENCES", "TRUE")
        Else
            OSGeo.GDAL.Gdal.SetConfigOption("DXF_TRANSLATE_ESCAPE_SEQUENCES", "FALSE")
        End If
        If unEdImportMain.GDAL_DXF_MergeBlockGeometries = True Then
            OSGeo.GDAL.Gdal.SetConfigOption("DXF_MERGE_BLOCK_GEOMETRIES", "TRUE")
        Else
            OSGeo.GDAL.Gdal.SetConfigOption("DXF_MERGE_BLOCK_GEOMETRIES", "FALSE")
        End If
    End Sub

    ''' <summary>
    ''' Imports one layer in four stages: choose the target tables, build their columns from the
    ''' layer's fields, read every feature into them, and finally register the tables that are new
    ''' and not empty with the service.
    ''' </summary>
    Private Sub ReadFeaturesFromLayer(ByVal lr As OSGeo.OGR.Layer, ByVal pszFilename As String, ByVal dstType As enumDataSourceType, ByVal boolIsNewFeatureTable As Boolean)
        Dim ogr_layerDef As OSGeo.OGR.FeatureDefn = lr.GetLayerDefn
        ' -----------------------------------------
        Dim lrName As String = ogr_layerDef.GetName.ToString
        ' The layer name becomes the non-spatial table's name. Diacritics are removed, the name is
        ' trimmed, and spaces and hyphens become underscores; e.g. "Road - Main" turns into
        ' "Road_-_Main" and then "Road___Main".
        lrName = unEdImportMain.RemoveDiacritismFromText(lrName.Trim)
        If lrName.Contains(" ") = True Then
            lrName = lrName.Replace(" ", "_")
        End If
        If lrName.Contains("-") = True Then
            lrName = lrName.Replace("-", "_")
        End If
        ' Define feature tables needed to hold assigned features.
        ' There will be 4: for points, texts, polylines and polygons.
        Dim objTablePoint As IFeatureTable = Nothing
        ' The four typed tables start as Nothing; they are either picked from existing tables
        ' below or passed as Nothing to IniTablesForVectorFiles.
        Dim objTableText As IFeatureTable = Nothing
        Dim objTablePolyline As IFeatureTable = Nothing
        Dim objTablePolygon As IFeatureTable = Nothing
        ' -----------------------------------------------------------------------------
        If boolIsNewFeatureTable = False Then
            ' When appending to an already loaded source, only tables from the service whose
            ' DataSourceName equals this file and that hold no features yet are reused, one per
            ' feature type. If several empty tables of the same type match, the last one found in
            ' the loop wins; tables that already have features are never reused.
            For Each kvp As KeyValuePair(Of String, IFeatureTable) In unEdImportMain.unEdService.Tables
                If pszFilename.Equals(kvp.Value.DataSourceName) = True Then
                    If kvp.Value.FeatureType = enumFeatureType.Point Then
                        If kvp.Value.Features.Count = 0 Then
                            objTablePoint = kvp.Value
                        End If
                    ElseIf kvp.Value.FeatureType = enumFeatureType.enumText Then
                        If kvp.Value.Features.Count = 0 Then
                            objTableText = kvp.Value
                        End If
                    ElseIf kvp.Value.FeatureType = enumFeatureType.Edge Then
                        If kvp.Value.Features.Count = 0 Then
                            objTablePolyline = kvp.Value
                        End If
                    ElseIf kvp.Value.FeatureType = enumFeatureType.Region Then
                        If kvp.Value.Features.Count = 0 Then
                            objTablePolygon = kvp.Value
                        End If
                    End If
                End If
            Next
        End If
        ' -----------------------------------------------------------------------------
        unEdImportMain.IniTablesForVectorFiles(pszFilename, _
                                               dstType, _
                                               False, _
                                               boolIsNewFeatureTable, _
                                               objTablePoint, objTableText, objTablePolyline, objTablePolygon)
        ' -----------------------------------------------------------------------------
        ' Define feature table for the layer fields and for features without geometry.
        ' -----------------------------------------------------------------------------
        Dim objTableSelected As IFeatureTable = unEdImportMain.objFactory.GetNewFeatureTable(enumFeatureType.ftNonSpatial, True)
        ' This non-spatial table carries the layer's attribute columns and receives the rows of
        ' features that have no geometry; it is named after the normalized layer name and
        ' described by the bare file name.
        objTableSelected.Name = lrName
        objTableSelected.Description = New FileInfo(pszFilename).Name
        objTableSelected.DataSourceName = pszFilename
        objTableSelected.DataSourceType = enumDataSourceType.FILE
        '------------------------------------------------------------------------------
        ' Prepare data structure for last created table of imported data source.
        '------------------------------------------------------------------------------
        Dim lstColumnNames As List(Of String) = Nothing
        ' Column structures are built only for FILE sources. For other source types lstColumnNames
        ' stays Nothing, so ReadFeatureDataAttributes builds no value dictionary and the features
        ' are imported without attributes.
        If dstType = enumDataSourceType.FILE Then
            lstColumnNames = New List(Of String)
            UpdateTableDataStructureFromLayer(lr, lstColumnNames, objTableSelected, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
        End If
        '------------------------------------------------------------------------------
        ' Read features and add them to proper table.
        '------------------------------------------------------------------------------
        Dim ogr_feature As OSGeo.OGR.Feature = Nothing
        ' ResetReading restarts iteration at the first feature. GetFeatureCount(1) forces a real
        ' count even when the driver would have to scan the layer; the count is used only to scale
        ' the progress value.
        lr.ResetReading()
        Dim featureCount As Integer = Convert.ToInt32(lr.GetFeatureCount(1))
        Dim progressValue As Integer = 0
        Dim percentValue As Integer = 0
        Dim status As Integer = 0
        unEdImportMain.unEdService.ProgressValue(status)
        Do
            progressValue += 1
            ' The counter is incremented before each read, including the final read that returns
            ' Nothing, so dividing by featureCount + 1 ends at 100. For example with 3 features
            ' the four passes report 25, 50, 75 and 100.
            percentValue = CInt(100 * progressValue / (featureCount + 1))
            ' The progress service is called only when the rounded percentage changes, which keeps
            ' large layers from flooding it with identical values.
            If Not percentValue = status Then
                status = percentValue
                unEdImportMain.unEdService.ProgressValue(status)
            End If
            ' -----------------------------------------------------
            ogr_feature = lr.GetNextFeature
            ' The loop ends when GetNextFeature returns Nothing; each feature is disposed once
            ' ReadFeature has taken its attributes and geometry from it.
            If ogr_feature IsNot Nothing Then
                ReadFeature(ogr_feature, ogr_layerDef, lstColumnNames, objTableSelected, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
                ogr_feature.Dispose()
            End If
        Loop Until ogr_feature Is Nothing
        ' ----------------------------------------------------------------------
        ' Add new feature tables if needed:
        ' ----------------------------------------------------------------------
        If boolIsNewFeatureTable = True AndAlso objTableSelected.RowCount > 0 Then
            unEdImportMain.unEdService.AddTable(objTableSelected)
        End If
        ' The local references are cleared after each registration decision, so from here on the
        ' tables are reachable only through the service.
        objTableSelected = Nothing
        ' Adding next tables for newly opened data source only, they will be also new tables.
        If boolIsNewFeatureTable = True AndAlso objTablePoint.Features.Count > 0 Then
            unEdImportMain.unEdService.AddTable(objTablePoint)
        End If
        objTablePoint = Nothing
        If boolIsNewFeatureTable = True AndAlso objTableText.Features.Count > 0 Then
            unEdImportMain.unEdService.AddTable(objTableText)
        End If
        objTableText = Nothing
        If boolIsNewFeatureTable = True AndAlso objTablePolyline.Features.Count > 0 Then
            unEdImportMain.unEdService.AddTable(objTablePolyline)
        End If
        objTablePolyline = Nothing
        If boolIsNewFeatureTable = True AndAlso objTablePolygon.Features.Count > 0 Then
            unEdImportMain.unEdService.AddTable(objTablePolygon)
        End If
        objTablePolygon = Nothing
    End Sub

    ''' <summary>
    ''' Builds one column definition per OGR field and applies it to all five tables. Five separate
    ''' DataColumn objects are needed because an ADO.NET DataColumn can belong to only one
    ''' DataTable. The final column names are appended to dbf_column_names in field order, so list
    ''' index i matches OGR field i when values are read later.
    ''' </summary>
    Private Sub UpdateTableDataStructureFromLayer(ByVal lr As OSGeo.OGR.Layer, ByRef dbf_column_names As List(Of String), ByRef objTableUnknown As IFeatureTable, ByRef objTablePoint As IFeatureTable, ByRef objTableText As IFeatureTable, ByRef objTablePolyline As IFeatureTable, ByRef objTablePolygon As IFeatureTable)
        Dim ogr_layerDef As OSGeo.OGR.FeatureDefn = lr.GetLayerDefn
        Dim ogr_layerFieldCount As Integer = ogr_layerDef.GetFieldCount
        If ogr_layerFieldCount > 0 Then
            Dim ogr_fieldDef As OSGeo.OGR.FieldDefn = Nothing
            Dim boolUpdateColumnName As Boolean = False
            ' ------------------------------
            ' Update columns.
            ogr_layerFieldCount -= 1
            For i As Integer = 0 To ogr_layerFieldCount
                ogr_fieldDef = ogr_layerDef.GetFieldDefn(i)
                ' A name clash is tested against the point table only, using the raw field name;
                ' on a clash the prefix is applied to the shared definition, so the column keeps
                ' the same name in all five tables.
                boolUpdateColumnName = objTablePoint.DataTable.Columns.Contains(ogr_fieldDef.GetNameRef)
                Dim dcUnknown As DataColumn = New DataColumn
                Dim dcPoint As DataColumn = New DataColumn
                Dim dcText As DataColumn = New DataColumn
                Dim dcPolyline As DataColumn = New DataColumn
                Dim dcPolygon As DataColumn = New DataColumn
                ' The name and type are decided once on dcUnknown, and the other four columns are
                ' copies of it, so every table gets an identical structure.
                UpdateDataColumnAttributesByFieldDeinition(ogr_fieldDef, boolUpdateColumnName, dcUnknown)
                CopyDataColumnAttributes(dcUnknown, dcPoint)
                CopyDataColumnAttributes(dcUnknown, dcText)
                CopyDataColumnAttributes(dcUnknown, dcPolyline)
                CopyDataColumnAttributes(dcUnknown, dcPolygon)
                ' ------------------------------
                dbf_column_names.Add(dcUnknown.ColumnName)
                objTableUnknown.ColumnAdd(dcUnknown)
                objTablePoint.ColumnAdd(dcPoint)
                objTableText.ColumnAdd(dcText)
                objTablePolyline.ColumnAdd(dcPolyline)
                objTablePolygon.ColumnAdd(dcPolygon)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps an OGR field definition to a DataColumn: the .NET type follows the OGR type and
    ''' subtype, and the name is then adjusted by fixed renames and an optional "DB_ADD_" prefix.
    ''' </summary>
    Private Sub UpdateDataColumnAttributesByFieldDeinition(ByVal fdef As OSGeo.OGR.FieldDefn, ByVal adjust_column_name As Boolean, ByRef dc As DataColumn)
        dc.ColumnName = fdef.GetNameRef
        dc.Caption = dc.ColumnName
        Select Case fdef.GetFieldType
            Case OSGeo.OGR.FieldType.OFTDate, _
                 OSGeo.OGR.FieldType.OFTDateTime, _
                 OSGeo.OGR.FieldType.OFTTime
                ' Date, date-time and time fields all become DateTime columns, matching the
                ' Convert.ToDateTime reading in ReadFeatureDataAttributes.
                dc.DataType = System.Type.[GetType]("System.DateTime")
            Case OSGeo.OGR.FieldType.OFTInteger ' ------------------------------- INTEGER
                ' Integer subtypes other than the three listed leave DataType at the DataColumn
                ' default, which is String.
                Select Case fdef.GetSubType
                    Case OSGeo.OGR.FieldSubType.OFSTBoolean
                        dc.DataType = System.Type.[GetType]("System.Boolean")
                    Case OSGeo.OGR.FieldSubType.OFSTInt16
                        dc.DataType = System.Type.[GetType]("System.Int16")
                    Case OSGeo.OGR.FieldSubType.OFSTNone
                        dc.DataType = System.Type.[GetType]("System.Int32")
                End Select
            Case OSGeo.OGR.FieldType.OFTInteger64 ' ----------------------------- INTEGER64
                dc.DataType = System.Type.[GetType]("System.Int64")
            Case OSGeo.OGR.FieldType.OFTReal ' ---------------------------------- REAL
                ' Real fields become Single for the Float32 subtype and Double when there is no
                ' subtype; other subtypes keep the default String type.
                Select Case fdef.GetSubType
                    Case OSGeo.OGR.FieldSubType.OFSTFloat32
                        dc.DataType = System.Type.[GetType]("System.Single")
                    Case OSGeo.OGR.FieldSubType.OFSTNone
                        dc.DataType = System.Type.[GetType]("System.Double")
                End Select
            Case OSGeo.OGR.FieldType.OFTString, OSGeo.OGR.FieldType.OFTWideString ' ------- STRING
                dc.DataType = System.Type.[GetType]("System.String")
                ' A declared width of 0 means the source gave no width, and 100 characters is used
                ' instead; a width of 254, for example, becomes MaxLength 254.
                dc.MaxLength = fdef.GetWidth
                If dc.MaxLength = 0 Then
                    dc.MaxLength = 100
                End If
            Case Else
                ' ----------------------------------------------------------------- DEFAULT
                dc.DataType = System.Type.[GetType]("System.String")
                ' Every other OGR type (lists, binary and the like) becomes a one-character string
                ' column.
                dc.MaxLength = 1
        End Select
        '  --------------------------------------------------------
        If dc.ColumnName.Contains("-") = True Then
            ' Hyphens are turned into underscores, the same rule applied to layer names.
            dc.ColumnName = dc.ColumnName.Replace("-", "_")
        End If
        ' ------------------------------------------------------------------
        If dc.ColumnName.ToLower.Equals("no") Then
            ' The renames are case-insensitive. "no" becomes "c_no" while its caption keeps the
            ' original spelling; "layer" and "text" become "LayerName" and "TextValue" and have
            ' their captions updated as well.
            dc.ColumnName = "c_no"
        End If
        If dc.ColumnName.ToLower.Equals("layer") Then
            dc.ColumnName = "LayerName"
            dc.Caption = dc.ColumnName
        End If
        If dc.ColumnName.ToLower.Equals("text") Then
            dc.ColumnName = "TextValue"
            dc.Caption = dc.ColumnName
        End If
        ' -----------------------------------------------------------------------------
        If adjust_column_name = True Then
            ' The prefix is applied last, so a clashing "text" field ends up as
            ' "DB_ADD_TextValue".
            dc.ColumnName = String.Format("DB_ADD_{0}", dc.ColumnName)
            dc.Caption = dc.ColumnName
        End If
    End Sub

    ''' <summary>
    ''' Copies name, caption and data type. MaxLength -1 is the DataColumn value for no limit, so
    ''' only a real limit is copied and the target otherwise keeps its default.
    ''' </summary>
    Private Sub CopyDataColumnAttributes(ByVal orig_dc As DataColumn, ByRef copy_dc As DataColumn)
        copy_dc.ColumnName = orig_dc.ColumnName
        copy_dc.Caption = orig_dc.Caption
        copy_dc.DataType = orig_dc.DataType
        If Not orig_dc.MaxLength = -1 Then
            copy_dc.MaxLength = orig_dc.MaxLength
        End If
    End Sub

    ''' <summary>
    ''' Attributes are read before the geometry so that one dictionary is shared by every part of a
    ''' multi-part geometry. A feature with geometry goes to the typed tables; a feature without
    ''' geometry becomes a row of the non-spatial table.
    ''' </summary>
    Private Sub ReadFeature(ByVal ogr_f As OSGeo.OGR.Feature, ByVal layer_def As OSGeo.OGR.FeatureDefn, ByVal dbf_column_names As List(Of String), ByRef objTableUnknown As IFeatureTable, ByRef objTablePoint As IFeatureTable, ByRef objTableText As IFeatureTable, ByRef objTablePolyline As IFeatureTable, ByRef objTablePolygon As IFeatureTable)
        ' ------------------------------------------------------------------
        ' Get feature ID and read attributes.
        ' ------------------------------------------------------------------
        Dim feature_id As Long = ogr_f.GetFID()
        Dim dbf_row As Dictionary(Of String, Object) = Nothing
        ReadFeatureDataAttributes(ogr_f, dbf_column_names, dbf_row)
        ' ------------------------------------------------------------------
        ' Get geometry reference.
        ' ------------------------------------------------------------------
        Dim ogr_geom As OSGeo.OGR.Geometry = ogr_f.GetGeometryRef
        ' ------------------------------------------------------------------
        If Not ogr_geom Is Nothing Then
            LoopThroughFeatureGeometry(ogr_geom, ogr_f.GetStyleString, dbf_row, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
        Else
            ' dbf_row can be Nothing here when no column list was built for this source type.
            objTableUnknown.RowAdd(dbf_row)
        End If
    End Sub

    ''' <summary>
    ''' values stays Nothing unless the feature has fields, a column list exists and the two counts
    ''' are equal; this guarantees that field i always has the key dbf_column_names(i).
    ''' </summary>
    Private Sub ReadFeatureDataAttributes(ByVal ogr_f As OSGeo.OGR.Feature, ByVal dbf_column_names As List(Of String), ByRef values As Dictionary(Of String, Object))
        ' ------------------------------------------------------------------
        Dim field_count As Integer = ogr_f.GetFieldCount
        If field_count > 0 AndAlso _
           Not dbf_column_names Is Nothing AndAlso _
           field_count = dbf_column_names.Count Then
            '   ---------------------------------------------------------------
            '   Prepare variables.
            '   ---------------------------------------------------------------
            values = New Dictionary(Of String, Object)
            '   ---------------------------------------------------------------
            '   Check each field.
            '   ---------------------------------------------------------------
            Dim dataValue As Object = Nothing
            Dim ogrType As FieldType = OSGeo.OGR.FieldType.OFTString
            field_count -= 1
            For i As Integer = 0 To field_count
                ' Fields that are not set are stored as DBNull.Value rather than a default value,
                ' so the row shows them as empty.
                If ogr_f.IsFieldSet(i) Then
                    ogrType = ogr_f.GetFieldType(i)
                    Select Case ogrType
                        Case OSGeo.OGR.FieldType.OFTString, _
                             OSGeo.OGR.FieldType.OFTWideString
                            dataValue = ogr_f.GetFieldAsString(i)
                        Case OSGeo.OGR.FieldType.OFTDate, _
                             OSGeo.OGR.FieldType.OFTDateTime, _
                             OSGeo.OGR.FieldType.OFTTime
                            ' Date and time values are parsed from OGR's string form with
                            ' Convert.ToDateTime, which follows the current culture's date rules.
                            dataValue = Convert.ToDateTime(ogr_f.GetFieldAsString(i))
                        Case OSGeo.OGR.FieldType.OFTInteger
                            Select Case ogr_f.GetFieldDefnRef(i).GetSubType
                                Case OSGeo.OGR.FieldSubType.OFSTBoolean
                                    ' For the Boolean subtype 0 gives False and any other integer
                                    ' gives True, matching the Boolean column created for that
                                    ' subtype.
                                    dataValue = Convert.ToBoolean(ogr_f.GetFieldAsInteger(i))
                                Case OSGeo.OGR.FieldSubType.OFSTInt16
                                    dataValue = Convert.ToInt16(ogr_f.GetFieldAsInteger(i))
                                Case OSGeo.OGR.FieldSubType.OFSTNone
                                    dataValue = ogr_f.GetFieldAsInteger(i)
                            End Select
                        Case OSGeo.OGR.FieldType.OFTInteger64
                            dataValue = ogr_f.GetFieldAsInteger64(i)
                        Case OSGeo.OGR.FieldType.OFTReal
                            Select Case ogr_f.GetFieldDefnRef(i).GetSubType
                                Case OSGeo.OGR.FieldSubType.OFSTFloat32
                                    ' Float32 values are read as Double and narrowed to Single so
                                    ' that they match the Single column chosen for that subtype.
                                    dataValue = Convert.ToSingle(ogr_f.GetFieldAsDouble(i))
                                Case OSGeo.OGR.FieldSubType.OFSTNone
                                    dataValue = ogr_f.GetFieldAsDouble(i)
                            End Select
                        Case Else
                            ' Any other field type is read as a string, matching the string column
                            ' created for the default case.
                            dataValue = ogr_f.GetFieldAsString(i)
                    End Select
                Else
                    dataValue = DBNull.Value
                End If
                '   ---------------------------------------------------------------
                '   Set value.
                '   ---------------------------------------------------------------
                values.Add( _
                          dbf_column_names.Item(i), _
                          dataValue)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns one geometry into features. A simple geometry becomes one graphic object with a style,
    ''' is routed to a table by its graphic type and gets the attribute values. Anything else is
    ''' treated as a container, and each sub-geometry is handled by calling this method again.
    ''' </summary>
    Private Sub LoopThroughFeatureGeometry(ByVal geom As OSGeo.OGR.Geometry, ByVal style_string As String, ByVal values As Dictionary(Of String, Object), ByRef objTablePoint As IFeatureTable, ByRef objTableText As IFeatureTable, ByRef objTablePolyline As IFeatureTable, ByRef objTablePolygon As IFeatureTable)
        Dim objFeature As IFeature = Nothing
        '   ---------------------------------------------------------------
        '   Check geometry type whether this is simple feature with 
        '   single geometry or item collection consisting of multiple 
        '   geometries.
        '   ---------------------------------------------------------------
        If IsSimpleGeometry(geom.GetGeometryType) = True Then
            '   - SINGLE GEOMETRY ---------------------------------------------------------
            '   Get new feature.
            '   Get new graphic object.
            '   Get new graphic object style.
            Dim objGraphicObject As IGraphicObject = Nothing
            ' The object and its style are created together by FillGraphicObjectFromGeometry; the
            ' style string then adjusts the factory's default style.
            Dim objGraphicObjectStyle As IGraphicObjectStyle = Nothing
            FillGraphicObjectFromGeometry(geom, style_string, objGraphicObject, objGraphicObjectStyle)
            ' Only a non-Nothing style string is applied; an empty string is ignored inside
            ' UpdateGraphicStyleByFeatureStyleString.
            If style_string IsNot Nothing Then
                UpdateGraphicStyleByFeatureStyleString(style_string, objGraphicObjectStyle)
            End If
            objFeature = unEdImportMain.objFactory.GetNewFeature(objGraphicObject)
            '   Add graphic object style to it.
            objFeature.Style = objGraphicObjectStyle
            '   Add feature to feature collection.
            Select Case objFeature.GraphicObject.Type
                ' Routing follows the graphic type and not the OGR geometry type, so a closed line
                ' string ends up in the polygon table and a point styled only with LABEL ends up
                ' in the text table.
                Case enumGraphicObjectType.POINT
                    objTablePoint.FeatureAdd(objFeature)
                Case enumGraphicObjectType.enumText
                    objTableText.FeatureAdd(objFeature)
                Case enumGraphicObjectType.UsekObjekt
                    objTablePolyline.FeatureAdd(objFeature)
                Case enumGraphicObjectType.enumPolygon
                    objTablePolygon.FeatureAdd(objFeature)
            End Select
            '   Update feature properties.
            If Not values Is Nothing Then
                ' The row is filled only after the feature has been added to its table, and only
                ' when the feature exposes a DataRow; the dictionary keys are the column names
                ' built from the layer fields.
                If objFeature.DataRow IsNot Nothing Then
                    unEdImportMain.FillDataRowByValues(objFeature.DataRow, values)
                    ' ------------------------------------------------------------
                    ' Overwrite text object value, in case of vector file, if needed.
                    ' ------------------------------------------------------------
                    If unEdImportMain.GDAL_VectorFilesUpdateTextFromDatabase = True Then
                        ' When the setting is on, a text feature whose table has a "Text" column
                        ' takes its displayed text from that column, replacing any t: value from
                        ' the LABEL style. The cast relies on text features carrying a text style.
                        If objFeature.GraphicObject.Type = enumGraphicObjectType.enumText AndAlso _
                           objFeature.DataRow.Table.Columns.Contains("Text") Then
                            CType(objFeature.Style, IGraphicObjectTextStyle).Text = Convert.ToString(objFeature.DataRow.Item("Text"))
                        End If
                    End If
                End If
            End If
        Else
            '   - GEOMETRY COLLECTION -----------------------------------------------------
            Dim geom_count As Integer = geom.GetGeometryCount
            ' Each part of a container is handled on its own with the same style string and
            ' values. For example a multipolygon of three polygons gives three polygon features,
            ' each filled with the same attribute values; a container with no parts gives nothing.
            If geom_count > 0 Then
                geom_count -= 1
                Dim ogr_g As OSGeo.OGR.Geometry = Nothing
                For i As Integer = 0 To geom_count
                    ogr_g = geom.GetGeometryRef(i)
                    If ogr_g IsNot Nothing Then
                        LoopThroughFeatureGeometry(ogr_g, style_string, values, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' True for point, line string and polygon in their 2D, 25D, M and ZM forms, and for the linear
    ''' ring. Every other type, including multi types and collections, is treated as a container and
    ''' split into its parts.
    ''' </summary>
    Private Function IsSimpleGeometry(ByVal geom_type As OSGeo.OGR.wkbGeometryType) As Boolean
        IsSimpleGeometry = False
        ' ---------------------------------------------------------------------------
        Select Case geom_type
            Case OSGeo.OGR.wkbGeometryType.wkbPoint, _
                 OSGeo.OGR.wkbGeometryType.wkbLineString, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygon, _
                 OSGeo.OGR.wkbGeometryType.wkbPoint25D, _
                 OSGeo.OGR.wkbGeometryType.wkbLineString25D, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygon25D, _
                 OSGeo.OGR.wkbGeometryType.wkbPointM, _
                 OSGeo.OGR.wkbGeometryType.wkbLineStringM, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygonM, _
                 OSGeo.OGR.wkbGeometryType.wkbPointZM, _
                 OSGeo.OGR.wkbGeometryType.wkbLineStringZM, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygonZM, _
                 OSGeo.OGR.wkbGeometryType.wkbLinearRing
                IsSimpleGeometry = True
        End Select
        ' ---------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Creates the graphic object and its default style through the factory, picking the graphic
    ''' type from the geometry type and, for points, from the style string. Both outputs are set to
    ''' Nothing for types that have no direct graphic form.
    ''' </summary>
    Private Sub FillGraphicObjectFromGeometry(ByVal geom As OSGeo.OGR.Geometry, ByVal style_string As String, ByRef graphic_object As IGraphicObject, ByRef graphic_style As IGraphicObjectStyle)
        Dim vertexes As List(Of unEdPoint) = Nothing
        Select Case geom.GetGeometryType
            Case OSGeo.OGR.wkbGeometryType.wkbUnknown, _
                 OSGeo.OGR.wkbGeometryType.wkbNone
                ' ---------------------------------------------------------------------------
                ' UNKNOWN.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbPoint, _
                 OSGeo.OGR.wkbGeometryType.wkbPoint25D, _
                 OSGeo.OGR.wkbGeometryType.wkbPointM, _
                 OSGeo.OGR.wkbGeometryType.wkbPointZM
                ' ---------------------------------------------------------------------------
                ' POINT.
                ' ---------------------------------------------------------------------------
                vertexes = GetListOfVertexesFromGeometry(geom)
                ' SYMBOL is checked before LABEL, so a style that has both gives a point; only a
                ' style with LABEL and no SYMBOL gives a text object.
                If style_string IsNot Nothing AndAlso _
                   style_string.Contains("SYMBOL") Then
                    graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, vertexes)
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                ElseIf style_string IsNot Nothing AndAlso _
                       style_string.Contains("LABEL") Then
                    graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.enumText, vertexes)
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumText)
                Else
                    graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, vertexes)
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                End If
            Case OSGeo.OGR.wkbGeometryType.wkbLineString, _
                 OSGeo.OGR.wkbGeometryType.wkbLineString25D, _
                 OSGeo.OGR.wkbGeometryType.wkbLineStringM, _
                 OSGeo.OGR.wkbGeometryType.wkbLineStringZM
                ' ---------------------------------------------------------------------------
                ' POLYLINE.
                ' ---------------------------------------------------------------------------
                vertexes = GetListOfVertexesFromGeometry(geom)
                ' A closed line string, one whose first and last points coincide, is imported as a
                ' polygon.
                If geom.IsRing = True Then
                    graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, vertexes)
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                Else
                    ' An open line string still becomes a polygon when its first and last vertices
                    ' are closer than the configured distance. For example with a threshold of
                    ' 0.001, a gap of 0.0004 gives a polygon and a gap of 0.002 gives a polyline
                    ' (UsekObjekt).
                    If unEdImportMath.PointToPointDistance(vertexes(0), vertexes(vertexes.Count - 1)) < unEdImportMain.DXF_PolygonizeLineStringFirstLastPointDistance Then
                        graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, vertexes)
                        graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                    Else
                        graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, vertexes)
                        graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                    End If
                End If
            Case OSGeo.OGR.wkbGeometryType.wkbPolygon, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygon25D, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygonM, _
                 OSGeo.OGR.wkbGeometryType.wkbPolygonZM
                ' ---------------------------------------------------------------------------
                ' POLYGON.
                ' ---------------------------------------------------------------------------
                If geom.GetGeometryCount > 0 Then
                    ' Only ring 0, the outer boundary, is converted, and any further rings (holes)
                    ' are not imported; a polygon with no rings falls back to reading its own
                    ' points.
                    vertexes = GetListOfVertexesFromGeometry(geom.GetGeometryRef(0))
                Else
                    vertexes = GetListOfVertexesFromGeometry(geom)
                End If
                graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, vertexes)
                graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
            Case OSGeo.OGR.wkbGeometryType.wkbMultiPoint, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPoint25D, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPointM, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPointZM
                ' ---------------------------------------------------------------------------
                ' MULTI POINT.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                ' Multi types produce no object here; LoopThroughFeatureGeometry splits them into
                ' their parts before this method is called for each part.
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbMultiLineString, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiLineString25D, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiLineStringM, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiLineStringZM
                ' ---------------------------------------------------------------------------
                ' MULTI POLYLINE.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbMultiPolygon, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPolygon25D, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPolygonM, _
                 OSGeo.OGR.wkbGeometryType.wkbMultiPolygonZM
                ' ---------------------------------------------------------------------------
                ' MULTI POLYGON.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbGeometryCollection, _
                 OSGeo.OGR.wkbGeometryType.wkbGeometryCollection25D, _
                 OSGeo.OGR.wkbGeometryType.wkbGeometryCollectionM, _
                 OSGeo.OGR.wkbGeometryType.wkbGeometryCollectionZM
                ' ---------------------------------------------------------------------------
                ' COLLECTION.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbLinearRing
                ' ---------------------------------------------------------------------------
                ' LINEAR RING.
                ' ---------------------------------------------------------------------------
                vertexes = GetListOfVertexesFromGeometry(geom)
                ' A linear ring is always closed, so it becomes a polygon directly.
                graphic_object = unEdImportMain.objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, vertexes)
                graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
            Case OSGeo.OGR.wkbGeometryType.wkbCurve, _
                 OSGeo.OGR.wkbGeometryType.wkbCurveZ, _
                 OSGeo.OGR.wkbGeometryType.wkbCurveM, _
                 OSGeo.OGR.wkbGeometryType.wkbCurveZM
                ' ---------------------------------------------------------------------------
                ' CURVE.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            Case OSGeo.OGR.wkbGeometryType.wkbSurface, _
                 OSGeo.OGR.wkbGeometryType.wkbSurfaceZ, _
                 OSGeo.OGR.wkbGeometryType.wkbSurfaceM, _
                 OSGeo.OGR.wkbGeometryType.wkbSurfaceZM
                ' ---------------------------------------------------------------------------
                ' SURFACE.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
            ' Any geometry type not listed above also yields Nothing for both the object and the
            ' style.
            Case Else
                ' ---------------------------------------------------------------------------
                ' UNSUPPORTED.
                ' ---------------------------------------------------------------------------
                graphic_object = Nothing
                graphic_style = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Copies each vertex into a new unEdPoint. The three-element buffer is reused for every
    ''' vertex, and a geometry with no points gives an empty list because the loop then runs from 0
    ''' to -1.
    ''' </summary>
    Private Function GetListOfVertexesFromGeometry(ByVal geom As OSGeo.OGR.Geometry) As List(Of unEdPoint)
        GetListOfVertexesFromGeometry = New List(Of unEdPoint)
        ' -------------------------------
        Dim pointCount As Integer = geom.GetPointCount
        Dim xyz() As Double = New Double() {0, 0, 0}
        Dim pointX As Double = 0
        Dim pointY As Double = 0
        Dim pointZ As Double = 0
        pointCount -= 1
        ' -------------------------------
        For i As Integer = 0 To pointCount
            geom.GetPoint(i, xyz)
            pointX = xyz(0)
            pointY = xyz(1)
            pointZ = xyz(2)
            GetListOfVertexesFromGeometry.Add(New unEdPoint(pointX, pointY, pointZ))
        Next
    End Function

    ''' <summary>
    ''' Dispatches on the style's feature type. Each branch reads the current pen, brush, size,
    ''' name, text or font, lets a helper change them through ByRef parameters, and writes the
    ''' results back through the same interfaces; a style string with none of the matching tools
    ''' leaves the style unchanged.
    ''' </summary>
    Private Sub UpdateGraphicStyleByFeatureStyleString(ByVal style_string As String, ByRef graphic_style As IGraphicObjectStyle)
        ' http://www.gdal.org/ogr/ogr_feature_style.html
        ' SYMBOL((c:<color>,o:<outlinecolor>,x:<xoffset>,y:<yoffset>,a:<angle>,s:<size>,id:"<symbolId>")[,...])
        ' PEN(c:<color>,w:<width>,id:"<penId>")
        ' BRUSH(fc:<color>,bc:<color>,id:"<brushId>")
        ' LABEL(f:"<fontname>",t:"<text>",a:<angle>,s:<size>,w:<spacing>,b:<bold>,i:<italic>,u:<underline>,s:<strikeout>,c:<color>,bc:<color>,o:<outlinecolor>,m:<backgroundcolr>,w:<stretch>,p:<placement>,dx:<xoffset>,dy:<yoffset>,ao:<alignedonly>,id:"<labelId>")
        If style_string Is Nothing OrElse style_string.Length < 1 Then Exit Sub
        ' ---------------------------------------------------------------------------
        If graphic_style.FeatureType = enumFeatureType.Point Then
            ' ---------------------------------------------------------------------------
            Dim styleTypePoint As IGraphicObjectPointStyle = CType(graphic_style, IGraphicObjectPointStyle)
            ' The point style is cast to the edge and region style interfaces to reach its pen,
            ' brush and diameter, so this branch relies on point styles implementing both.
            Dim iPen As IPen = CType(styleTypePoint, IGraphicObjectEdgeStyle).Pen
            Dim iBrush As IBrush = CType(styleTypePoint, IGraphicObjectRegionStyle).Brush
            Dim symbolSize As Integer = Convert.ToInt32(CType(styleTypePoint, IGraphicObjectRegionStyle).Diameter)
            Dim symbolName As String = styleTypePoint.unEdPointStyle
            ' A point with a SYMBOL tool gets its color, outline, size and symbol name updated; a
            ' point without one gets only its pen updated, for example from PEN(c:#FF0000).
            If style_string.Contains("SYMBOL") Then
                UpdateSymbolFromFeatureStyleString(style_string, iPen, iBrush, symbolSize, symbolName)
            Else
                UpdatePenFromFeatureStyleString(style_string, iPen)
            End If
            ' Update values.
            CType(styleTypePoint, IGraphicObjectEdgeStyle).Pen = iPen
            CType(styleTypePoint, IGraphicObjectRegionStyle).Brush = iBrush
            CType(styleTypePoint, IGraphicObjectRegionStyle).Diameter = symbolSize
            styleTypePoint.unEdPointStyle = symbolName
            ' ---------------------------------------------------------------------------
        ElseIf graphic_style.FeatureType = enumFeatureType.Edge Then
            ' ---------------------------------------------------------------------------
            Dim styleTypePolyline As IGraphicObjectEdgeStyle = CType(graphic_style, IGraphicObjectEdgeStyle)
            ' A polyline has only a pen, so only the PEN tool matters for it.
            Dim iPen As IPen = styleTypePolyline.Pen
            ' Update values.
            UpdatePenFromFeatureStyleString(style_string, iPen)
            styleTypePolyline.Pen = iPen
            ' ---------------------------------------------------------------------------
        ElseIf graphic_style.FeatureType = enumFeatureType.Region Then
            ' ---------------------------------------------------------------------------
            Dim styleTypeRegion As IGraphicObjectRegionStyle = CType(graphic_style, IGraphicObjectRegionStyle)
            ' A region uses the PEN tool for its outline and the BRUSH tool for its fill, and the
            ' two are updated independently.
            Dim iEdgePen As IPen = CType(styleTypeRegion, IGraphicObjectEdgeStyle).Pen
            ' Update values.
            UpdatePenFromFeatureStyleString(style_string, iEdgePen)
            CType(styleTypeRegion, IGraphicObjectEdgeStyle).Pen = iEdgePen
            Dim iRegionBrush As IBrush = styleTypeRegion.Brush
            UpdateBrushFromFeatureStyleString(style_string, iRegionBrush)
            styleTypeRegion.Brush = iRegionBrush
            ' ---------------------------------------------------------------------------
        ElseIf graphic_style.FeatureType = enumFeatureType.enumText Then
            ' ---------------------------------------------------------------------------
            Dim styleTypeText As IGraphicObjectTextStyle = CType(graphic_style, IGraphicObjectTextStyle)
            ' A text object takes its text value and its font from the LABEL tool.
            Dim textValue As String = styleTypeText.Text
            Dim iFont As IFont = styleTypeText.Font
            ' Update values.
            UpdateTextFromFeatureStyleString(style_string, textValue, iFont)
            styleTypeText.Text = textValue
            styleTypeText.Font = iFont
            ' ---------------------------------------------------------------------------
        End If
    End Sub

    ''' <summary>
    ''' Reads the content inside PEN(...) and applies c: (color), w: (width), p: (dash pattern) and
    ''' id: (pen style); each parameter that is missing leaves that part of the pen unchanged.
    ''' </summary>
    Private Sub UpdatePenFromFeatureStyleString(ByVal style_string As String, ByRef ip As IPen)
        Dim style_substring As String = GetStyleStringFromStyleDefinition(style_string, "PEN")
        If style_substring.Length < 1 Then Exit Sub
        Dim start_position As Integer = -1
        ' -------------------------------------
        ' PEN color definition.
        ' --------------------------
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "c:")
        ' The color is parsed into the pen's current color object, which is then copied back onto
        ' the pen.
        If start_position > -1 Then
            Dim c As IColor = ip.Color
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            unEdImportMain.CopyColorToObject(c, ip)
        End If
        ' PEN line width in pixels.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "w:")
        If start_position > -1 Then
            ' The width is rounded to whole pixels with a minimum of 1. For example w:2px stays 2,
            ' and w:0.5mm at 96 dpi is 0.0005 m, or about 1.89 px, which rounds to 2. A value in
            ' "g" is first divided by 1000 and then converted as if it were meters.
            Dim value_magnitude As Single = -1S
            Dim unit_string As String = String.Empty
            GetValueWithUnitFromStyleDefinition(style_substring, start_position, value_magnitude, unit_string)
            If unit_string.Equals("g") = True Then
                value_magnitude = value_magnitude / 1000
            End If
            value_magnitude = UnitsConversion(value_magnitude, unit_string, "px")
            Dim value As Integer = Convert.ToInt32(value_magnitude)
            If value < 1 Then value = 1
            ip.Width = value
        End If
        ' PEN Dash Pattern.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "p:")
        If start_position > -1 Then
            ' The dash pattern is a quoted, space-separated list whose entries are each converted
            ' to pixels, e.g. p:"4px 2px" gives [4, 2].
            Dim values As String() = GetSubContentFromStyleString(style_substring, start_position, True).Split(Convert.ToChar(" "))
            Dim count As Integer = values.Length - 1
            Dim value_magnitudes(count) As Single
            Dim unit_string As String = String.Empty
            For i As Integer = 0 To count
                GetValueWithUnitFromString(values(i), value_magnitudes(i), unit_string)
                value_magnitudes(i) = UnitsConversion(value_magnitudes(i), unit_string, "px")
            Next
            ip.DashPattern = value_magnitudes.ToList
        End If
        ' PEN or BRUSH style definitions.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "id:")
        If start_position > -1 Then
            ' The id list is quoted and comma-separated. The first entry containing "ogr-pen"
            ' decides, and the loop stops there even when the number is not one of those below, in
            ' which case the dash style is left unchanged.
            Dim attributes As String() = GetSubContentFromStyleString(style_substring, start_position, True).Split(Convert.ToChar(","))
            Dim count As Integer = attributes.Length - 1
            For i As Integer = 0 To count
                If attributes(i).ToLower.Contains("ogr-pen") = True Then
                    If attributes(i).ToLower.Equals("ogr-pen-0") = True Then
                        ' Pens 0 and 1 map to Solid, 2 to 4 to Dash, 5 to Dot, 6 to DashDot, 7 to
                        ' DashDotDot and 8 to Custom.
                        ip.DashStyle = DashStyle.Solid
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-1") = True Then
                        ip.DashStyle = DashStyle.Solid
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-2") = True Then
                        ip.DashStyle = DashStyle.Dash
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-3") = True Then
                        ip.DashStyle = DashStyle.Dash
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-4") = True Then
                        ip.DashStyle = DashStyle.Dash
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-5") = True Then
                        ip.DashStyle = DashStyle.Dot
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-6") = True Then
                        ip.DashStyle = DashStyle.DashDot
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-7") = True Then
                        ip.DashStyle = DashStyle.DashDotDot
                    ElseIf attributes(i).ToLower.Equals("ogr-pen-8") = True Then
                        ip.DashStyle = DashStyle.Custom
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the content inside BRUSH(...) and applies fc: (fore color), bc: (back color) and id:
    ''' (brush type); parameters that are missing leave the brush unchanged.
    ''' </summary>
    Private Sub UpdateBrushFromFeatureStyleString(ByVal style_string As String, ByRef ib As IBrush)
        Dim style_substring As String = GetStyleStringFromStyleDefinition(style_string, "BRUSH")
        If style_substring.Length < 1 Then Exit Sub
        Dim start_position As Integer = -1
        ' -------------------------------------
        ' BRUSH foreground color definition.
        ' --------------------------
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "fc:")
        ' The last argument of CopyColorToObject decides the target color: True for the fore color
        ' here and False for the back color below.
        If start_position > -1 Then
            Dim c As IColor = ib.ForeColor
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            unEdImportMain.CopyColorToObject(c, ib, True)
        End If
        ' BRUSH background color definition.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "bc:")
        If start_position > -1 Then
            Dim c As IColor = ib.BackColor
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            unEdImportMain.CopyColorToObject(c, ib, False)
        End If
        ' PEN or BRUSH style definitions.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "id:")
        If start_position > -1 Then
            Dim attributes As String() = GetSubContentFromStyleString(style_substring, start_position, True).Split(Convert.ToChar(","))
            Dim count As Integer = attributes.Length - 1
            For i As Integer = 0 To count
                If attributes(i).ToLower.Contains("ogr-brush") = True Then
                    ' Brush 0 means no fill, 1 a solid fill, and 2 to 7 hatched fills: horizontal,
                    ' vertical, backward diagonal, forward diagonal, cross and diagonal cross.
                    ' Only the first "ogr-brush" entry is used.
                    If attributes(i).ToLower.Equals("ogr-brush-0") = True Then
                        ib.Type = enumBrushType.NoBrush
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-1") = True Then
                        ib.Type = enumBrushType.SolidColor
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-2") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.Horizontal
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-3") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.Vertical
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-4") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.BackwardDiagonal
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-5") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.ForwardDiagonal
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-6") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.Cross
                    ElseIf attributes(i).ToLower.Equals("ogr-brush-7") = True Then
                        ib.Type = enumBrushType.Hatched
                        ib.HatchStyle = HatchStyle.DiagonalCross
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the content inside SYMBOL(...) and applies c:, o:, s: and id: to the point's brush,
    ''' pen, diameter and symbol name; parameters that are missing leave those values unchanged.
    ''' </summary>
    Private Sub UpdateSymbolFromFeatureStyleString(ByVal style_string As String, ByRef ip As IPen, ByRef ib As IBrush, ByRef symbol_size As Integer, ByRef symbol_name As String)
        Dim style_substring As String = GetStyleStringFromStyleDefinition(style_string, "SYMBOL")
        If style_substring.Length < 1 Then Exit Sub
        Dim start_position As Integer = -1
        ' -------------------------------------
        ' Symbol color.
        ' --------------------------
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "c:")
        If start_position > -1 Then
            ' The symbol color goes into the brush's back color, and the brush type is set to
            ' NoBrush.
            Dim c As IColor = ib.BackColor
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            ib.Type = enumBrushType.NoBrush
            unEdImportMain.CopyColorToObject(c, ib, False)
        End If
        ' Symbol contour color.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "o:")
        If start_position > -1 Then
            ' The outline color goes into the pen's color.
            Dim c As IColor = ip.Color
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            unEdImportMain.CopyColorToObject(c, ip)
        End If
        ' Symbol size.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "s:")
        If start_position > -1 Then
            Dim value_magnitude As Single = -1S
            Dim unit_string As String = String.Empty
            GetValueWithUnitFromStyleDefinition(style_substring, start_position, value_magnitude, unit_string)
            ' A size without a unit scales the current diameter, e.g. s:2 on diameter 5 gives 10.
            ' A size with a unit becomes tenths of millimeters, e.g. s:2pt is about 0.706 mm and
            ' gives 7. The result is at least 1.
            If unit_string.Length < 1 Then
                value_magnitude = value_magnitude * symbol_size
            Else
                value_magnitude = 10 * UnitsConversion(value_magnitude, unit_string, "mm")
            End If
            Dim value As Integer = Convert.ToInt32(value_magnitude)
            If value < 1 Then value = 1
            symbol_size = value
        End If
        ' Symbol Name.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "id:")
        If start_position > -1 Then
            Dim attributes As String() = GetSubContentFromStyleString(style_substring, start_position, True).Split(Convert.ToChar(","))
            Dim count As Integer = attributes.Length - 1
            For i As Integer = 0 To count
                ' Symbols 0 to 10 map, in order, to cross_1, cross_2, circle_1, circle_2,
                ' square_1, square_2, triangle_1, triangle_2, junction_1, junction_2 and
                ' junction_3. Only the first "ogr-sym" entry is used, and an unknown number keeps
                ' the current name.
                If attributes(i).ToLower.Contains("ogr-sym") = True Then
                    If attributes(i).ToLower.Equals("ogr-sym-0") = True Then
                        symbol_name = "cross_1"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-1") = True Then
                        symbol_name = "cross_2"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-2") = True Then
                        symbol_name = "circle_1"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-3") = True Then
                        symbol_name = "circle_2"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-4") = True Then
                        symbol_name = "square_1"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-5") = True Then
                        symbol_name = "square_2"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-6") = True Then
                        symbol_name = "triangle_1"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-7") = True Then
                        symbol_name = "triangle_2"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-8") = True Then
                        symbol_name = "junction_1"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-9") = True Then
                        symbol_name = "junction_2"
                    ElseIf attributes(i).ToLower.Equals("ogr-sym-10") = True Then
                        symbol_name = "junction_3"
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The LABEL content runs to the closing bracket at the end of the style string when there is
    ''' one, so a ")" inside the t: text does not cut the content short.
    ''' </summary>
    Private Sub UpdateTextFromFeatureStyleString(ByVal style_string As String, ByRef text_value As String, ByRef f As IFont)
        Dim style_substring As String = GetStyleStringFromStyleDefinition(style_string, "LABEL", True)
        If style_substring.Length < 1 Then Exit Sub
        Dim start_position As Integer = -1
        ' -------------------------------------
        ' Font name.
        ' --------------------------
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "f:")
        If start_position > -1 Then
            ' f: may name several fonts separated by spaces; the first one that is installed
            ' becomes the font name, and if none is installed the font keeps its current name.
            Dim candidates As String() = GetSubContentFromStyleString(style_substring, start_position, True).Split(Convert.ToChar(" "))
            Dim count As Integer = candidates.Length - 1
            For i As Integer = 0 To count
                If IsFontInstalled(candidates(i)) = True Then
                    f.Name = candidates(i)
                    Exit For
                End If
            Next
        End If
        ' Text Size.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "s:")
        If start_position > -1 Then
            Dim value_magnitude As Single = -1S
            Dim unit_string As String = String.Empty
            GetValueWithUnitFromStyleDefinition(style_substring, start_position, value_magnitude, unit_string)
            ' The size is converted to "g". A size in "g" or without a unit stays unchanged, while
            ' a size in pt is converted to meters, e.g. s:12pt gives about 0.00423.
            f.Size = UnitsConversion(value_magnitude, unit_string, "g")
        End If
        ' TEXT string - do not sanitize string.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "t:")
        If start_position > -1 Then
            text_value = GetSubContentFromStyleString(style_substring, start_position, True)
            ' If string does contain '\\' we need this check.
            If text_value.Contains("\\") = True Then
                text_value = text_value.Replace("\\", "")
            End If
        End If
        ' Text orientation(angle).
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "a:")
        If start_position > -1 Then
            ' The angle is read up to the next comma or bracket and normalized by StringToNumber
            ' before it is parsed as a Single.
            f.Orientation = Single.Parse(unEdImportMain.StringToNumber(GetSubContentFromStyleString(style_substring, start_position, False)))
        End If
        ' Text color.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "c:")
        If start_position > -1 Then
            ' The text color starts from a fresh factory color rather than from the font's current
            ' color before the parsed value is applied to the font.
            Dim c As IColor = unEdImportMain.objFactory.GetNewColor()
            UpdateColorDefinitionFromStyleString(style_substring, start_position, c)
            unEdImportMain.CopyColorToObject(c, f)
        End If
        ' Text Allignment.
        start_position = GetStartPositionOfStyleParameterContent(style_substring, "p:")
        If start_position > -1 Then
            ' The p: value decides both alignments. 1-3 and 10-12 give Far, 4-6 Center and 7-9
            ' Near horizontally; 1, 4, 7 and 10 give Near, 2, 5, 8 and 11 Center and 3, 6, 9 and
            ' 12 Far vertically. For example p:5 gives Center and Center, and p:1 gives Far and
            ' Near.
            Dim allignment_value As Integer = Integer.Parse(GetSubContentFromStyleString(style_substring, start_position, False))
            Select Case allignment_value
                Case 1, 2, 3, 10, 11, 12
                    f.Alignment = System.Drawing.StringAlignment.Far
                Case 4, 5, 6
                    f.Alignment = System.Drawing.StringAlignment.Center
                Case 7, 8, 9
                    f.Alignment = System.Drawing.StringAlignment.Near
            End Select
            Select Case allignment_value
                Case 1, 4, 7, 10
                    f.LineAlignment = System.Drawing.StringAlignment.Near
                Case 2, 5, 8, 11
                    f.LineAlignment = System.Drawing.StringAlignment.Center
                Case 3, 6, 9, 12
                    f.LineAlignment = System.Drawing.StringAlignment.Far
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the bracket that follows the tool name and the next ")". For
    ''' example "PEN(c:#FF0000,w:2px)" with "PEN" gives "c:#FF0000,w:2px"; an empty string means
    ''' that the tool is absent.
    ''' </summary>
    Private Function GetStyleStringFromStyleDefinition(ByVal style_string As String, ByVal tool_mark As String, Optional ByVal is_bracket_last_char As Boolean = False) As String
        GetStyleStringFromStyleDefinition = String.Empty
        ' --------------------------------------------------------------------------------------
        If style_string.Contains(tool_mark) Then
            Dim start_position As Integer = style_string.IndexOf(tool_mark)
            start_position = style_string.IndexOf("(", start_position + 1)
            Dim end_position As Integer = style_string.IndexOf(")", start_position + 1)
            ' With the flag set and a style string that ends in ")", the last character is used as
            ' the end instead of the first ")" found after the opening bracket.
            If is_bracket_last_char = True AndAlso style_string.Substring(style_string.Length - 1, 1).Equals(")") Then
                end_position = style_string.Length - 1
            End If
            GetStyleStringFromStyleDefinition = style_string.Substring(start_position + 1, end_position - start_position - 1)
        Else
            GetStyleStringFromStyleDefinition = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns the index just past "parameter", or -1. A match counts only at the very start or
    ''' right after a comma, so "c:" does not match inside "bc:" or "fc:". For example in
    ''' "c:#FF0000,w:2px", "w:" is found at ",w:" at index 9, giving 12, the position of "2".
    ''' </summary>
    Private Function GetStartPositionOfStyleParameterContent(ByVal style_string As String, ByVal parameter As String) As Integer
        GetStartPositionOfStyleParameterContent = -1
        If style_string.Substring(0, parameter.Length).Equals(parameter) Then
            GetStartPositionOfStyleParameterContent = parameter.Length
        ElseIf style_string.Contains("," & parameter) Then
            GetStartPositionOfStyleParameterContent = style_string.IndexOf("," & parameter)
            GetStartPositionOfStyleParameterContent = GetStartPositionOfStyleParameterContent + (parameter.Length + 1)
        End If
    End Function

    ''' <summary>
    ''' With quotes, returns the text between the first quote at or after start_position and the
    ''' next quote, or the end of the string. Without quotes, returns the text from start_position
    ''' up to the next comma, else the next ")", else the end; e.g. position 12 in "c:#FF0000,w:2px"
    ''' gives "2px".
    ''' </summary>
    Private Function GetSubContentFromStyleString(ByVal style_string As String, ByVal start_position As Integer, Optional ByVal contains_quotes As Boolean = False) As String
        GetSubContentFromStyleString = String.Empty
        Dim end_position As Integer = -1
        If contains_quotes = True Then
            start_position = style_string.IndexOf(""""c, start_position)
            end_position = style_string.IndexOf(""""c, start_position + 1)
            If end_position = -1 Then
                end_position = style_string.Length
            End If
            GetSubContentFromStyleString = style_string.Substring(start_position + 1, end_position - start_position - 1)
        Else
            end_position = style_string.IndexOf(",", start_position)
            If end_position = -1 Then
                end_position = style_string.IndexOf(")", start_position)
            End If
            If end_position = -1 Then
                end_position = style_string.Length
            End If
            GetSubContentFromStyleString = style_string.Substring(start_position, end_position - start_position)
        End If
    End Function

    ''' <summary>
    ''' Expects "#RRGGBB" or "#RRGGBBAA". The first seven characters give the color, and the two
    ''' after them are read as a hexadecimal alpha, so "#FF000080" gives alpha 128.
    ''' </summary>
    Private Sub UpdateColorDefinitionFromStyleString(ByVal style_string As String, ByVal start_position As Integer, ByRef obj_color As IColor)
        Dim color_string As String = GetSubContentFromStyleString(style_string, start_position, False)
        If color_string.Length = 7 Then
            obj_color.SetColor(ColorTranslator.FromHtml(color_string))
        Else
            obj_color.SetColor(ColorTranslator.FromHtml(color_string.Substring(0, 7)))
            obj_color.Alpha = Convert.ToInt32(color_string.Substring(7, 2), 16)
        End If
    End Sub

    ''' <summary>
    ''' Cuts out the unquoted parameter value and splits it into a number and a unit.
    ''' </summary>
    Private Sub GetValueWithUnitFromStyleDefinition(ByVal style_string As String, ByVal start_position As Integer, ByRef value_magnitude As Single, ByRef unit_string As String)
        Dim str_of_value As String = GetSubContentFromStyleString(style_string, start_position, False)
        GetValueWithUnitFromString(str_of_value, value_magnitude, unit_string)
    End Sub

    ''' <summary>
    ''' A value that parses as a plain number has no unit. Otherwise the units are tried in the
    ''' order g, px, pt, mm, cm, in; the first one contained in the text is taken, and the number is
    ''' parsed from the text without its last unit-length characters, e.g. "2.5mm" gives 2.5 and
    ''' "mm".
    ''' </summary>
    Private Sub GetValueWithUnitFromString(ByVal str_of_value As String, ByRef value_magnitude As Single, ByRef unit_string As String)
        Dim result As Single = -1S
        If Single.TryParse(unEdImportMain.StringToNumber(str_of_value), result) Then
            value_magnitude = result
            unit_string = String.Empty
        Else
            Dim symbol_units() As String = {"g", "px", "pt", "mm", "cm", "in"}
            For i As Integer = 0 To symbol_units.Length - 1
                If str_of_value.Contains(symbol_units(i)) Then
                    value_magnitude = Single.Parse(unEdImportMain.StringToNumber(str_of_value.Substring(0, str_of_value.Length - symbol_units(i).Length)))
                    unit_string = symbol_units(i)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' GDI+ substitutes a fallback family when a requested font is unknown, so the font counts as
    ''' installed only if the created font reports the requested name, compared without regard to
    ''' case.
    ''' </summary>
    Private Function IsFontInstalled(ByVal font_name As String) As Boolean
        Using testFont As Font = New Font(font_name, 10)
            Return 0 = String.Compare(font_name, testFont.Name, StringComparison.InvariantCultureIgnoreCase)
        End Using
    End Function

    ''' <summary>
    ''' Converts by way of meters. Equal units return the input unchanged, "g" values pass through
    ''' as if they were meters, and an empty or unknown source unit also leaves the number as meters
    ''' before it is converted to the target unit.
    ''' </summary>
    Private Function UnitsConversion(ByVal source_value As Single, ByVal source_unit As String, ByVal target_unit As String) As Single
        ' source_value - single
        ' source_unit - string ("g", "px", "pt", "mm", "cm", "in")
        ' target_unit - string ("g", "px", "pt", "mm", "cm", "in")
        ' -----------------------------------------------------------------
        ' - TEST
        If source_unit.Equals(target_unit) Then Return source_value
        ' - PREPARE
        Dim meter_value As Double = Convert.ToDouble(source_value)
        Select Case source_unit
            Case "g"
                meter_value = source_value
            Case "px"
                ' The screen's horizontal DPI is used when a Graphics object for the desktop can
                ' be obtained, and 96 otherwise.
                Dim dpi As Single = 96.0
                Dim g As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                If Not g Is Nothing Then
                    dpi = g.DpiX
                End If
                ' One pixel is 1/dpi of an inch, and an inch is 0.0254 m, so 96 px at 96 dpi gives
                ' 0.0254 m.
                meter_value = source_value * (1 / dpi * 0.0254)
            Case "pt"
                ' A point is 1/72 inch, so 72 pt gives 0.0254 m.
                meter_value = source_value * (1 / 72 * 0.0254)
            Case "mm"
                meter_value = source_value / 1000
            Case "cm"
                meter_value = source_value / 100
            Case "in"
                meter_value = source_value * 0.0254
        End Select
        ' - CONVERT
        UnitsConversion = UnitsConversionFromMeters(meter_value, target_unit)
    End Function

    ''' <summary>
    ''' The reverse step, from meters to the target unit; "g" leaves the number as it is, and an
    ''' unknown target unit does the same.
    ''' </summary>
    Private Function UnitsConversionFromMeters(ByVal source_value As Double, ByVal target_unit As String) As Single
        ' source_value - double
        ' target_unit - string ("g", "px", "pt", "mm", "cm", "in")
        ' -----------------------------------------------------------------
        Select Case target_unit
            Case "g"
                ' Value stays as it is.
            Case "px"
                Dim dpi As Single = 96.0
                Dim g As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                If Not g Is Nothing Then
                    dpi = g.DpiX
                End If
                ' Meters are divided by the length of one pixel, so 0.0005 m at 96 dpi gives about
                ' 1.89 px.
                source_value = source_value / (1 / dpi * 0.0254)
            Case "pt"
                source_value = source_value / (1 / 72 * 0.0254)
            Case "mm"
                source_value = source_value * 1000
            Case "cm"
                source_value = source_value * 100
            Case "in"
                source_value = source_value / 0.0254
        End Select
        ' - CONVERT
        UnitsConversionFromMeters = Convert.ToSingle(source_value)
    End Function

#End Region

End Module
