' Gathers the shared state and helpers used by the import code: a host service object and its
' object factory, created once by reflection, plus import settings that start with the defaults
' below and may be overwritten from an XML file. Around them sit builders for the attribute tables
' of imported vector files and LandXML sections, row filling with string truncation, and OLE DB
' schema and query helpers. There are also readers and writers of Well Known Binary for points,
' lines and single-ring polygons, translation of form texts, file and folder dialogs, and text and
' number conversions. CreateInstanceOfUnEdService has to run first, because the table, feature,
' dialog and translation helpers dereference unEdService or objFactory without checking them.
' Methods with a Try block pass errors to GlobalWriteError and hand back a default or partial
' result instead of throwing, and nothing is reported while the service is still missing.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports sellaTia.TypeLib

Module unEdImportMain

    ''' <summary>
    ''' Host service shared by the whole module; it stays Nothing until CreateInstanceOfUnEdService
    ''' finds and creates it, and while it is Nothing GlobalWriteError drops every error report.
    ''' </summary>
    Friend unEdService As unEdServis
    ''' <summary>
    ''' Factory for feature tables, features, graphic objects and styles, fetched from the service
    ''' in the same step that creates it; the table and feature builders below call it without a
    ''' null check.
    ''' </summary>
    Friend objFactory As IObjectFactory
    ''' <summary>
    ''' Starting folder of the open-file dialog; ShowOpenFileDialogue replaces it with the service's
    ''' active directory before showing the dialog and with the folder of the first chosen file
    ''' afterwards, so the value set here is replaced before that method reads it.
    ''' </summary>
    Friend strApplicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    ''' <summary>
    ''' The settings from here to the end of the list keep these defaults unless
    ''' LoadApplicationSettings finds an element of the same name with a non-empty value attribute
    ''' in its XML file.
    ''' </summary>
    Friend DXF_SystemTextEncodingCodePage As Integer = 65001
    ''' <summary>
    ''' Both distances are read from the settings file through StringToNumber, so either "." or ","
    ''' may be used as the decimal separator there.
    ''' </summary>
    Friend DXF_BulgeVertexesDistance As Single = 1.0
    Friend DXF_PolygonizeLineStringFirstLastPointDistance As Single = 0.01
    ''' <summary>
    ''' Code page handed to SelectEncoding when GetTextFileContentAsStringArray reads text files; a
    ''' number that no installed encoding carries makes SelectEncoding fall back to
    ''' Encoding.Default.
    ''' </summary>
    Friend TXT_SystemTextEncodingCodePage As Integer = 1250
    ''' <summary>
    ''' Boolean settings are converted with CBool, which accepts "True" and "False" text as well as
    ''' numbers, with zero meaning False.
    ''' </summary>
    Friend Entity_InsertBlock_as_MarkStylePoint As Boolean = False
    Friend DxfFilesReading_UseGdal As Boolean = True
    ''' <summary>
    ''' Kept as text, unlike the numeric code pages above; LoadApplicationSettings copies the value
    ''' without any check.
    ''' </summary>
    Friend GDAL_DXF_EncodingPageName As String = "UTF-8"
    Friend GDAL_DXF_TranslateEscapeSequences As Boolean = True
    Friend GDAL_DXF_MergeBlockGeometries As Boolean = False
    Friend GDAL_VectorFilesUpdateTextFromDatabase As Boolean = True

    ''' <summary>
    ''' Creates the point, text, polyline and polygon feature tables for one vector file, but only
    ''' for the ByRef arguments that arrive as Nothing. When boolTableFields is set it also adds the
    ''' shared attribute columns plus extra ones chosen by the file extension. Because existing
    ''' tables are kept and columns are added only when missing, the same four tables can be passed
    ''' again for further files without duplicating anything. Tables created before an exception
    ''' stay assigned to the caller, so a failure can leave some tables new and the rest still
    ''' Nothing.
    ''' </summary>
    Friend Sub IniTablesForVectorFiles(strFileName As String, dstType As enumDataSourceType, boolTableFields As Boolean, boolIsNewFeatureTable As Boolean, ByRef objTablePoint As IFeatureTable, ByRef objTableText As IFeatureTable, ByRef objTablePolyline As IFeatureTable, ByRef objTablePolygon As IFeatureTable)
        Try
            ' get initial information about file
            Dim infoOFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
            ' adjust table name (remove diacritism, blank space and other special characters)
            Dim strTableName As String = infoOFile.Name.Substring(0, infoOFile.Name.Length - infoOFile.Extension.Length)
            ' The base name is the file name without extension, trimmed and stripped of accents,
            ' with only spaces and hyphens turned into underscores. For "Mapa řeky - 2.dxf" this
            ' gives "Mapa reky - 2", then "Mapa_reky_-_2", then "Mapa_reky___2", and tables such
            ' as "Mapa_reky___2_POINT"; other punctuation stays in the name.
            strTableName = unEdImportMain.RemoveDiacritismFromText(strTableName.Trim)
            If strTableName.Contains(" ") Then strTableName = strTableName.Replace(" ", "_")
            If strTableName.Contains("-") Then strTableName = strTableName.Replace("-", "_")
            'create table for geometry entities
            If objTablePoint Is Nothing Then
                ' The last argument is True only for file data sources; Description gets the bare
                ' file name with extension, DataSourceName the path as passed in.
                objTablePoint = objFactory.GetNewFeatureTable(enumFeatureType.POINT, strTableName & "_POINT", dstType = enumDataSourceType.FILE)
                With objTablePoint
                    .Description = infoOFile.Name
                    .DataSourceName = strFileName
                    .DataSourceType = dstType
                    .DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                End With
            End If
            If objTableText Is Nothing Then
                ' The text, polyline and polygon tables follow the same pattern, each paired with
                ' the graphic style type that matches its feature type.
                objTableText = objFactory.GetNewFeatureTable(enumFeatureType.enumText, strTableName & "_TEXT", dstType = enumDataSourceType.FILE)
                With objTableText
                    .Description = infoOFile.Name
                    .DataSourceName = strFileName
                    .DataSourceType = dstType
                    .DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumText)
                End With
            End If
            If objTablePolyline Is Nothing Then
                objTablePolyline = objFactory.GetNewFeatureTable(enumFeatureType.Edge, strTableName & "_POLYLINE", dstType = enumDataSourceType.FILE)
                With objTablePolyline
                    .Description = infoOFile.Name
                    .DataSourceName = strFileName
                    .DataSourceType = dstType
                    .DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                End With
            End If
            If objTablePolygon Is Nothing Then
                objTablePolygon = objFactory.GetNewFeatureTable(enumFeatureType.Region, strTableName & "_POLYGON", dstType = enumDataSourceType.FILE)
                With objTablePolygon
                    .Description = infoOFile.Name
                    .DataSourceName = strFileName
                    .DataSourceType = dstType
                    .DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                End With
            End If
            'check and adjust structure of geometry tables
            If boolTableFields Then
                ' all geometry entities
                ' "_LAYER" column (the source of DRAWING LAYER, VECTOR LAYER, ...)
                Dim theColumns1(3) As DataColumn
                ' Four separate column objects are built, one per table, because a DataColumn
                ' instance can belong to just one DataTable; the same pattern repeats for every
                ' column below.
                For i As Integer = 0 To theColumns1.Length - 1
                    theColumns1(i) = New DataColumn
                    theColumns1(i).DataType = Type.GetType("System.String")
                    theColumns1(i).MaxLength = 250
                    theColumns1(i).ColumnName = "_LAYER"
                    theColumns1(i).Caption = theColumns1(i).ColumnName
                Next
                ' Adding only when the name is missing keeps the call repeatable; an existing
                ' column of that name is kept as it is, even if its type or length differ from the
                ' one built here.
                If Not objTablePoint.DataTable.Columns.Contains("_LAYER") Then objTablePoint.ColumnAdd(theColumns1(0))
                If Not objTableText.DataTable.Columns.Contains("_LAYER") Then objTableText.ColumnAdd(theColumns1(1))
                If Not objTablePolyline.DataTable.Columns.Contains("_LAYER") Then objTablePolyline.ColumnAdd(theColumns1(2))
                If Not objTablePolygon.DataTable.Columns.Contains("_LAYER") Then objTablePolygon.ColumnAdd(theColumns1(3))
                'values from field of feature
                '_COLOR
                Dim theColumns2(3) As DataColumn
                For i As Integer = 0 To theColumns2.Length - 1
                    theColumns2(i) = New DataColumn
                    ' _COLOR and _WIDTH are Int32 columns without a MaxLength, so
                    ' FillDataRowByValues does not truncate into them; the string columns in this
                    ' method are capped at 250 characters.
                    theColumns2(i).DataType = Type.GetType("System.Int32")
                    theColumns2(i).ColumnName = "_COLOR"
                    theColumns2(i).Caption = theColumns2(i).ColumnName
                Next
                If Not objTablePoint.DataTable.Columns.Contains("_COLOR") Then objTablePoint.ColumnAdd(theColumns2(0))
                If Not objTableText.DataTable.Columns.Contains("_COLOR") Then objTableText.ColumnAdd(theColumns2(1))
                If Not objTablePolyline.DataTable.Columns.Contains("_COLOR") Then objTablePolyline.ColumnAdd(theColumns2(2))
                If Not objTablePolygon.DataTable.Columns.Contains("_COLOR") Then objTablePolygon.ColumnAdd(theColumns2(3))
                '_WIDTH
                Dim theColumns3(3) As DataColumn
                For i As Integer = 0 To theColumns3.Length - 1
                    theColumns3(i) = New DataColumn
                    theColumns3(i).DataType = Type.GetType("System.Int32")
                    theColumns3(i).ColumnName = "_WIDTH"
                    theColumns3(i).Caption = theColumns3(i).ColumnName
                Next
                If Not objTablePoint.DataTable.Columns.Contains("_WIDTH") Then objTablePoint.ColumnAdd(theColumns3(0))
                If Not objTableText.DataTable.Columns.Contains("_WIDTH") Then objTableText.ColumnAdd(theColumns3(1))
                If Not objTablePolyline.DataTable.Columns.Contains("_WIDTH") Then objTablePolyline.ColumnAdd(theColumns3(2))
                If Not objTablePolygon.DataTable.Columns.Contains("_WIDTH") Then objTablePolygon.ColumnAdd(theColumns3(3))
                '_STYLE
                Dim theColumns4(3) As DataColumn
                For i As Integer = 0 To theColumns4.Length - 1
                    theColumns4(i) = New DataColumn
                    theColumns4(i).DataType = Type.GetType("System.String")
                    theColumns4(i).MaxLength = 250
                    theColumns4(i).ColumnName = "_STYLE"
                    theColumns4(i).Caption = theColumns4(i).ColumnName
                Next
                If Not objTablePoint.DataTable.Columns.Contains("_STYLE") Then objTablePoint.ColumnAdd(theColumns4(0))
                If Not objTableText.DataTable.Columns.Contains("_STYLE") Then objTableText.ColumnAdd(theColumns4(1))
                If Not objTablePolyline.DataTable.Columns.Contains("_STYLE") Then objTablePolyline.ColumnAdd(theColumns4(2))
                If Not objTablePolygon.DataTable.Columns.Contains("_STYLE") Then objTablePolygon.ColumnAdd(theColumns4(3))
                ' columns of tables for special file extensions
                If String.Equals(infoOFile.Extension.ToUpper, ".DXF") Then
                    '_INSERT_ID (Entity Handle)
                    Dim theColumns5(3) As DataColumn
                    ' The extension is upper-cased before the test, so ".dxf" and ".DXF" both
                    ' select this branch; files with an extension other than DXF or DGN get only
                    ' the four common columns.
                    For i As Integer = 0 To theColumns5.Length - 1
                        theColumns5(i) = New DataColumn
                        theColumns5(i).DataType = Type.GetType("System.String")
                        theColumns5(i).MaxLength = 250
                        theColumns5(i).ColumnName = "_INSERT_ID"
                        theColumns5(i).Caption = theColumns5(i).ColumnName
                    Next
                    If Not objTablePoint.DataTable.Columns.Contains("_INSERT_ID") Then objTablePoint.ColumnAdd(theColumns5(0))
                    If Not objTableText.DataTable.Columns.Contains("_INSERT_ID") Then objTableText.ColumnAdd(theColumns5(1))
                    If Not objTablePolyline.DataTable.Columns.Contains("_INSERT_ID") Then objTablePolyline.ColumnAdd(theColumns5(2))
                    If Not objTablePolygon.DataTable.Columns.Contains("_INSERT_ID") Then objTablePolygon.ColumnAdd(theColumns5(3))
                    '_BLOCK_NAME
                    Dim theColumns6(3) As DataColumn
                    For i As Integer = 0 To theColumns6.Length - 1
                        theColumns6(i) = New DataColumn
                        theColumns6(i).DataType = Type.GetType("System.String")
                        theColumns6(i).MaxLength = 250
                        theColumns6(i).ColumnName = "_BLOCK_NAME"
                        theColumns6(i).Caption = theColumns6(i).ColumnName
                    Next
                    If Not objTablePoint.DataTable.Columns.Contains("_BLOCK_NAME") Then objTablePoint.ColumnAdd(theColumns6(0))
                    If Not objTableText.DataTable.Columns.Contains("_BLOCK_NAME") Then objTableText.ColumnAdd(theColumns6(1))
                    If Not objTablePolyline.DataTable.Columns.Contains("_BLOCK_NAME") Then objTablePolyline.ColumnAdd(theColumns6(2))
                    If Not objTablePolygon.DataTable.Columns.Contains("_BLOCK_NAME") Then objTablePolygon.ColumnAdd(theColumns6(3))
                    '_X_ALIGN and _Y_ALIGN (text alignment)
                    Dim theColumns7(1) As DataColumn
                    ' The alignment pair is Double and goes to the text table only, so theColumns7
                    ' has two entries instead of four; index 0 becomes "_X_ALIGN" and index 1
                    ' "_Y_ALIGN".
                    For i As Integer = 0 To theColumns7.Length - 1
                        theColumns7(i) = New DataColumn
                        theColumns7(i).DataType = Type.GetType("System.Double")
                        If i = 0 Then
                            theColumns7(i).ColumnName = "_X_ALIGN"
                        Else
                            theColumns7(i).ColumnName = "_Y_ALIGN"
                        End If
                        theColumns7(i).Caption = theColumns7(i).ColumnName
                    Next
                    If Not objTableText.DataTable.Columns.Contains("_X_ALIGN") Then objTableText.ColumnAdd(theColumns7(0))
                    If Not objTableText.DataTable.Columns.Contains("_Y_ALIGN") Then objTableText.ColumnAdd(theColumns7(1))
                ElseIf String.Equals(infoOFile.Extension.ToUpper, ".DGN") Then
                    ' _ELEMENT_ID
                    Dim theColumns8(3) As DataColumn
                    ' DGN files get three 250-character string columns on all four tables instead
                    ' of the DXF set.
                    For i As Integer = 0 To theColumns8.Length - 1
                        theColumns8(i) = New DataColumn
                        theColumns8(i).DataType = Type.GetType("System.String")
                        theColumns8(i).MaxLength = 250
                        theColumns8(i).ColumnName = "_ELEMENT_ID"
                        theColumns8(i).Caption = theColumns8(i).ColumnName
                    Next
                    If Not objTablePoint.DataTable.Columns.Contains("_ELEMENT_ID") Then objTablePoint.ColumnAdd(theColumns8(0))
                    If Not objTableText.DataTable.Columns.Contains("_ELEMENT_ID") Then objTableText.ColumnAdd(theColumns8(1))
                    If Not objTablePolyline.DataTable.Columns.Contains("_ELEMENT_ID") Then objTablePolyline.ColumnAdd(theColumns8(2))
                    If Not objTablePolygon.DataTable.Columns.Contains("_ELEMENT_ID") Then objTablePolygon.ColumnAdd(theColumns8(3))
                    ' _ELEMENT_TYPE
                    Dim theColumns9(3) As DataColumn
                    For i As Integer = 0 To theColumns9.Length - 1
                        theColumns9(i) = New DataColumn
                        theColumns9(i).DataType = Type.GetType("System.String")
                        theColumns9(i).MaxLength = 250
                        theColumns9(i).ColumnName = "_ELEMENT_TYPE"
                        theColumns9(i).Caption = theColumns9(i).ColumnName
                    Next
                    If Not objTablePoint.DataTable.Columns.Contains("_ELEMENT_TYPE") Then objTablePoint.ColumnAdd(theColumns9(0))
                    If Not objTableText.DataTable.Columns.Contains("_ELEMENT_TYPE") Then objTableText.ColumnAdd(theColumns9(1))
                    If Not objTablePolyline.DataTable.Columns.Contains("_ELEMENT_TYPE") Then objTablePolyline.ColumnAdd(theColumns9(2))
                    If Not objTablePolygon.DataTable.Columns.Contains("_ELEMENT_TYPE") Then objTablePolygon.ColumnAdd(theColumns9(3))
                    ' _ATTRIBUTE_LINKAGE
                    Dim theColumns10(3) As DataColumn
                    For i As Integer = 0 To theColumns10.Length - 1
                        theColumns10(i) = New DataColumn
                        theColumns10(i).DataType = Type.GetType("System.String")
                        theColumns10(i).MaxLength = 250
                        theColumns10(i).ColumnName = "_ATTRIBUTE_LINKAGE"
                        theColumns10(i).Caption = theColumns10(i).ColumnName
                    Next
                    If Not objTablePoint.DataTable.Columns.Contains("_ATTRIBUTE_LINKAGE") Then objTablePoint.ColumnAdd(theColumns10(0))
                    If Not objTableText.DataTable.Columns.Contains("_ATTRIBUTE_LINKAGE") Then objTableText.ColumnAdd(theColumns10(1))
                    If Not objTablePolyline.DataTable.Columns.Contains("_ATTRIBUTE_LINKAGE") Then objTablePolyline.ColumnAdd(theColumns10(2))
                    If Not objTablePolygon.DataTable.Columns.Contains("_ATTRIBUTE_LINKAGE") Then objTablePolygon.ColumnAdd(theColumns10(3))
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller cannot tell that table setup
            ' stopped part way; a malformed path makes GetFileInfo throw, which also ends up here.
            GlobalWriteError("unEdImportMain:IniTablesForVectorFiles", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the feature table for the LandXML section named by strLandXMLName, with a fixed set
    ''' of attribute columns per section, and hands it back through objTable. A recognised name
    ''' replaces whatever objTable held. An unrecognised name leaves objTable untouched, and if that
    ''' incoming table is not Nothing it still receives the file as its data source.
    ''' </summary>
    Friend Sub IniTableForLandXML(strFileName As String, strLandXMLName As String, ByRef objTable As IFeatureTable)
        Try
            ' get initial information about file
            Dim infoOFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
            ' adjust table name (remove diacritism, blank space and other special characters)
            Dim strTableName As String = infoOFile.Name.Substring(0, infoOFile.Name.Length - infoOFile.Extension.Length)
            strTableName = unEdImportMain.RemoveDiacritismFromText(strTableName.Trim)
            If strTableName.Contains(" ") Then strTableName = strTableName.Replace(" ", "_")
            If strTableName.Contains("-") Then strTableName = strTableName.Replace("-", "_")
            ' Section names are matched exactly and with case, so "cgpoints" falls through without
            ' creating a table.
            Select Case strLandXMLName
                Case "CgPoints"
                    ' points
                    objTable = objFactory.GetNewFeatureTable(enumFeatureType.POINT, strTableName & "_CgPoints", True)
                    objTable.DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                    ' The type list runs parallel to the name list: "String" means a 50-character
                    ' string and "String.250" a 250-character one, so only the description column
                    ' gets the longer limit.
                    IniTableStringColumns(New String() {"_name", "_code", "_desc", "CgPoints_name"}, objTable, New String() {"String", "String", "String.250", "String"})
                Case "Alignments"
                    ' alignments (polylines)
                    objTable = objFactory.GetNewFeatureTable(enumFeatureType.Edge, strTableName & "_Alignments", True)
                    objTable.DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                    ' Without a type list every alignment column becomes a 50-character string.
                    IniTableStringColumns(New String() {"ProfAlign_name", "ProfSurf_name", "Profile_name", "Alignment_name", "Alignments_name"}, objTable)
                Case "PipeNetworkStructs"
                    ' sewage manholes (points)
                    objTable = objFactory.GetNewFeatureTable(enumFeatureType.POINT, strTableName & "_PipeNetworkStructs", True)
                    objTable.DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                    ' Dimensions and elevations are Double; the nine names are matched by position
                    ' with the nine types, so inserting a name without its type misaligns every
                    ' later pair.
                    IniTableStringColumns(New String() {"Struct_name", "Struct_shape", "Struct_length", "Struct_width", "Struct_elevRim", "Struct_elevSump",
                                                   "Struct_desc", "PipeNetwork_name", "PipeNetwork_type"}, objTable, New String() {"String", "String", "Double", "Double", "Double",
                                                                                                                               "Double", "String.250", "String", "String"})
                Case "PipeNetworkPipes"
                    ' sewage sections (polylines)
                    objTable = objFactory.GetNewFeatureTable(enumFeatureType.Edge, strTableName & "_PipeNetworkPipes", True)
                    objTable.DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                    ' Fourteen names pair with fourteen types; the start and end structure
                    ' references stay strings, while length, slope, inverts, width and height are
                    ' Double.
                    IniTableStringColumns(New String() {"Pipe_name", "Struct_refStart", "Struct_refEnd", "Pipe_length", "Pipe_slope", "Pipe_invert_in", "Pipe_invert_out",
                                                   "Pipe_desc", "Pipe_shape", "Pipe_width", "Pipe_height", "Pipe_material",
                                                   "PipeNetwork_name", "PipeNetwork_type"}, objTable, New String() {"String", "String", "String", "Double", "Double", "Double",
                                                                                                               "Double", "String.250", "String", "Double", "Double", "String", "String", "String"})
                Case "Parcels"
                    ' parcels
                    objTable = objFactory.GetNewFeatureTable(enumFeatureType.Region, strTableName & "_Parcels", True)
                    objTable.DefaultStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                    ' Parcel area is stored as Double next to the 50-character parcel name.
                    IniTableStringColumns(New String() {"Parcel_name", "area"}, objTable, New String() {"String", "Double"})
            End Select
            ' set data source
            If objTable IsNot Nothing Then
                ' The data source is set after the Select so that it covers every branch that
                ' produced a table.
                With objTable
                    .DataSourceName = strFileName
                    .DataSourceType = enumDataSourceType.FILE
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:IniTableForLandXML", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one column per name to objTable, skipping names the table already has. With no type
    ''' list each column is a 50-character string; otherwise system_types(i) decides the type of
    ''' names(i). A type list shorter than the name list raises an index error that is logged, and
    ''' the columns added so far stay in place.
    ''' </summary>
    Private Sub IniTableStringColumns(names() As String, ByRef objTable As IFeatureTable, Optional system_types() As String = Nothing)
        Try
            Dim max_index As Integer = names.Length - 1
            Dim columns(max_index) As DataColumn
            If system_types Is Nothing Then
                For i As Integer = 0 To max_index
                    columns(i) = New DataColumn
                    columns(i).DataType = Type.GetType("System.String")
                    columns(i).MaxLength = 50
                    columns(i).ColumnName = names(i)
                    columns(i).Caption = names(i)
                    If Not objTable.DataTable.Columns.Contains(names(i)) Then objTable.ColumnAdd(columns(i))
                Next
            Else
                For i As Integer = 0 To max_index
                    columns(i) = New DataColumn
                    ' Plain "String" gives a 50-character string column.
                    If String.Equals(system_types(i), "String") Then
                        columns(i).DataType = Type.GetType("System.String")
                        columns(i).MaxLength = 50
                    ElseIf system_types(i).IndexOf("String.") > -1 Then
                        columns(i).DataType = Type.GetType("System.String")
                        columns(i).MaxLength = CInt(system_types(i).Substring(7))
                    Else
                        ' Any other entry is prefixed with "System." and resolved by Type.GetType,
                        ' so "Double" becomes System.Double; only types that Type.GetType finds
                        ' from such a bare name fit here.
                        columns(i).DataType = Type.GetType("System." & system_types(i))
                    End If
                    columns(i).ColumnName = names(i)
                    columns(i).Caption = names(i)
                    If Not objTable.DataTable.Columns.Contains(names(i)) Then objTable.ColumnAdd(columns(i))
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:IniTableStringColumns", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every key/value pair of values into the column of the same name in r. String values
    ''' longer than a column's MaxLength are cut to that length first, and the cut value is also
    ''' written back into the dictionary, so the caller sees the shortened text afterwards. A key
    ''' with no matching column makes the column lookup return Nothing, the resulting exception is
    ''' logged, and the pairs after it are not copied.
    ''' </summary>
    Friend Sub FillDataRowByValues(ByRef r As DataRow, values As Dictionary(Of String, Object))
        Try
            For v_index As Integer = 0 To values.Count - 1
                If r.Table.Columns(values.Keys(v_index)).DataType = Type.GetType("System.String") Then
                    If values(values.Keys(v_index)) IsNot Nothing Then
                        If Not IsDBNull(values(values.Keys(v_index))) Then
                            ' A MaxLength of -1 means no limit, so such columns take the full
                            ' text; Nothing and DBNull skip the length check and are assigned
                            ' unchanged. With MaxLength 50, a 60-character value is stored as its
                            ' first 50 characters.
                            If r.Table.Columns(values.Keys(v_index)).MaxLength > -1 AndAlso values(values.Keys(v_index)).ToString.Length > r.Table.Columns(values.Keys(v_index)).MaxLength Then
                                values(values.Keys(v_index)) = values(values.Keys(v_index)).ToString.Substring(0, r.Table.Columns(values.Keys(v_index)).MaxLength)
                            End If
                        End If
                    End If
                End If
                ' Non-string values go in as they are and are converted, or rejected, by the
                ' DataRow according to the column type.
                r(values.Keys(v_index)) = values(values.Keys(v_index))
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:FillDataRowByValues", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets SubType on the nodes that pumps and weirs are connected from, taking the three tables
    ''' by fixed names from the service. Pumps are handled first and weirs second, so a node that is
    ''' the from-node of both an enabled pump and a selected weir ends with the weir value.
    ''' </summary>
    Friend Sub AdjustSubTypeOfPumpsAndWeirs()
        Try
            ' adjust subtype to pump
            Dim tblNodes As IFeatureTable = unEdService.Table("k_uzel")
            Dim tblPumps As IFeatureTable = unEdService.Table("k_cerpadlo")
            Dim tblWeirs As IFeatureTable = unEdService.Table("k_preliv")
            ' '''''''''''''''''''''''''''''''''''''''''''''''''
            ' element subtype  = 230 -> weir
            ' element subtype  = 240 -> pump
            ' '''''''''''''''''''''''''''''''''''''''''''''''''
            Dim node As IFeature = Nothing
            ' Only enabled pumps count; the filter text goes to SelectFeatures as it is, and a
            ' Nothing or empty result skips the loop.
            Dim selected_pumps As List(Of IFeature) = tblPumps.SelectFeatures("ENABLED=True")
            If selected_pumps IsNot Nothing AndAlso selected_pumps.Count > 0 Then
                For f_index As Integer = 0 To selected_pumps.Count - 1
                    ' The node is looked up by the pump's FromConnection feature ID; a pump whose
                    ' node is not found is passed over.
                    node = tblNodes.Feature(selected_pumps(f_index).FromConnection.FeatureID)
                    If node IsNot Nothing Then node.SubType = 240
                Next
            End If
            ' adjust subtype to weir
            Dim selected_weirs As List(Of IFeature) = tblWeirs.SelectFeatures("ENABLED=True AND (c_vypocet_typ=4 OR c_vypocet_typ=5)")
            ' Weirs must be enabled and have c_vypocet_typ 4 or 5; weirs with other values leave
            ' their nodes as they were.
            If selected_weirs IsNot Nothing AndAlso selected_weirs.Count > 0 Then
                For f_index As Integer = 0 To selected_weirs.Count - 1
                    node = tblNodes.Feature(selected_weirs(f_index).FromConnection.FeatureID)
                    If node IsNot Nothing Then node.SubType = 230
                Next
            End If
        Catch ex As Exception
            ' If any of the three table lookups yields Nothing, the first call on it throws and
            ' the remaining steps are skipped after logging.
            GlobalWriteError("unEdImportMain:AdjustSubTypeOfPumpsAndWeirs", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists plain table names through the OLE DB Tables schema rowset. The four restrictions are
    ''' catalog, schema, table name and table type, and only the type is fixed to "TABLE", which
    ''' leaves views and system tables out. On error the list collected so far is returned, never
    ''' Nothing.
    ''' </summary>
    Friend Function GetListOfUserTables(dbCon As Data.OleDb.OleDbConnection) As List(Of String)
        Dim tables As New List(Of String)
        Try
            Dim obj_table_filters As Object() = New Object() {Nothing, Nothing, Nothing, "TABLE"}
            Dim obj_table As DataTable = dbCon.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, obj_table_filters)
            For Each obj_row As DataRow In obj_table.Rows
                tables.Add(obj_row("TABLE_NAME").ToString)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetListOfUserTables", ex)
        End Try
        Return tables
    End Function

    ''' <summary>
    ''' Restricts the Primary_Keys schema rowset to table_name and returns PK_NAME from its first
    ''' row, which is the key's constraint name rather than a column name. A key over several
    ''' columns gives several rows, of which only the first is read. A table without a primary key,
    ''' or an error, yields an empty string.
    ''' </summary>
    Friend Function GetPrimaryKey(dbCon As Data.OleDb.OleDbConnection, table_name As String) As String
        Dim result As String = String.Empty
        Try
            Dim obj_table_filters As Object() = New Object() {Nothing, Nothing, table_name}
            Dim obj_table As DataTable = dbCon.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Primary_Keys, obj_table_filters)
            If obj_table.Rows.Count > 0 Then
                result = CType(obj_table.Rows(0)("PK_NAME"), String)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetPrimaryKey", ex)
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Runs sql through an adapter and returns the filled table. FillSchema runs first with
    ''' AddWithKey, so the result carries the source's key, column types and lengths before the rows
    ''' arrive. Unlike the two schema helpers above, a failure returns Nothing, so callers must test
    ''' for it.
    ''' </summary>
    Friend Function GetDataTable(dbCon As Data.OleDb.OleDbConnection, sql As String) As System.Data.DataTable
        Dim dt As New DataTable
        Try
            Dim dat As New System.Data.OleDb.OleDbDataAdapter(New System.Data.OleDb.OleDbCommand(sql, dbCon))
            dat.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey
            dat.FillSchema(dt, System.Data.SchemaType.Source)
            dat.Fill(dt)
            dat.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetDataTable", ex)
            Return Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Finds the first entry whose TableName equals table_name exactly, with case. Because
    ''' GDB_GeomColumns is a Structure, "Return Nothing" hands back its default value, with
    ''' TableName Nothing and ShapeType 0. Callers therefore cannot test the result with Is Nothing
    ''' and must check a field instead. An empty list gives the same default value, as does a
    ''' Nothing list, whose Count access throws inside the Try and is logged.
    ''' </summary>
    Friend Function GetTableGDB_GeomColumns(listGDB_GeomColumns As List(Of GDB_GeomColumns), table_name As String) As GDB_GeomColumns
        Dim indexOfRecord As Integer = -1
        Try
            Dim maxIndex As Integer = listGDB_GeomColumns.Count
            If maxIndex < 1 Then Return Nothing
            maxIndex -= 1
            For i As Integer = 0 To maxIndex
                If String.Equals(listGDB_GeomColumns.Item(i).TableName, table_name) Then
                    indexOfRecord = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetTableGDB_GeomColumns", ex)
        End Try
        If indexOfRecord < 0 Then
            Return Nothing
        Else
            Return listGDB_GeomColumns.Item(indexOfRecord)
        End If
    End Function

    ''' <summary>
    ''' Copies column definitions, not rows, from sSourceDataTable into the DataTable behind
    ''' sFeatureTable, skipping names already present. New columns accept nulls, are not unique, and
    ''' take over caption, default value and MaxLength from the source. They are added straight to
    ''' the DataTable rather than through ColumnAdd. The result lists the added names, or is Nothing
    ''' when none were added.
    ''' </summary>
    Friend Function GetAndTransferColumnsOfDataTable(ByRef sFeatureTable As IFeatureTable, sSourceDataTable As DataTable) As List(Of String)
        Dim names As New List(Of String)
        Try
            ' add columns from ogr datasource in attribute table in unEd
            Dim dtDestination As DataTable = sFeatureTable.DataTable
            For cIndex As Integer = 0 To sSourceDataTable.Columns.Count - 1
                Dim columnFromSource As DataColumn = sSourceDataTable.Columns.Item(cIndex)
                ' Byte-array and auto-increment columns are not copied, so binary fields and
                ' generated keys of the source stay out of the attribute table.
                If Not dtDestination.Columns.Contains(columnFromSource.ColumnName) AndAlso columnFromSource.DataType IsNot GetType(Byte()) AndAlso Not columnFromSource.AutoIncrement Then
                    names.Add(columnFromSource.ColumnName)
                    Dim newColumn As New DataColumn(columnFromSource.ColumnName, columnFromSource.DataType)
                    With newColumn
                        .AllowDBNull = True
                        .AutoIncrement = False
                        .Caption = columnFromSource.Caption
                        .DefaultValue = columnFromSource.DefaultValue
                        .MaxLength = columnFromSource.MaxLength
                        .Unique = False
                    End With
                    dtDestination.Columns.Add(newColumn)
                End If
                columnFromSource = Nothing
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetAndTransferColumnsOfDataTable", ex)
        End Try
        If names.Count > 0 Then
            Return names
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Comparison delegate for sorting a List(Of GDB_GeomColumns) by TableName with
    ''' String.CompareTo, which is culture-sensitive; a Nothing TableName in p1 throws.
    ''' </summary>
    Friend Function CompareGDBGeomColumnsByTableName(p1 As GDB_GeomColumns, p2 As GDB_GeomColumns) As Integer
        Return p1.TableName.CompareTo(p2.TableName)
    End Function

    ''' <summary>
    ''' Orders by the integer ShapeType, so after sorting, entries with the same shape code sit next
    ''' to each other.
    ''' </summary>
    Friend Function CompareGDBGeomColumnsByShapeType(p1 As GDB_GeomColumns, p2 As GDB_GeomColumns) As Integer
        Return p1.ShapeType.CompareTo(p2.ShapeType)
    End Function

#Region "Readers and writers of byte array (Well Known Binary)"

    ''' <summary>
    ''' Every writer below stores its value at position and advances position by the bytes written,
    ''' so consecutive calls lay out consecutive WKB fields. The caller must size byte_array
    ''' beforehand; writing past its end throws, is logged, and position is then not advanced.
    ''' </summary>
    Private Sub SetByteToByteArray(value As Byte, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            byte_array(position) = value
            position += 1
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetByteToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The integer goes through a 4-byte unmanaged buffer and comes out in the machine's native
    ''' byte order, which on little-endian hardware matches the byte-order flag 1 that the WKB
    ''' writers put first. The buffer is freed in Finally even when the copy fails.
    ''' </summary>
    Private Sub SetIntegerToByteArray(value As Integer, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)  ' allocate unmanage memory buffer as size of integer 
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, ptr, False)    ' transfer structure to unmanage memory block
            Runtime.InteropServices.Marshal.Copy(ptr, byte_array, position, 4)  ' transfer block of unmanage memory to byte array
            position += 4
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetIntegerToByteArray", ex)
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)    ' release allocated unmanage memory
        End Try
    End Sub

    ''' <summary>
    ''' Same scheme with an 8-byte buffer for a Double.
    ''' </summary>
    Private Sub SetDoubleToByteArray(value As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)  ' allocate unmanage memory buffer as size of double
        Try
            System.Runtime.InteropServices.Marshal.StructureToPtr(value, ptr, False)    ' transfer structure to unmanage memory block
            Runtime.InteropServices.Marshal.Copy(ptr, byte_array, position, 8)  ' transfer block of unmanage memory to byte array
            position += 8
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetDoubleToByteArray", ex)
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)    ' release allocated unmanage memory
        End Try
    End Sub

    ''' <summary>
    ''' Writes X then Y, 16 bytes in all.
    ''' </summary>
    Private Sub SetPointToByteArray(x As Double, y As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            SetDoubleToByteArray(x, position, byte_array)
            SetDoubleToByteArray(y, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetPointToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the point count taken from x.Length followed by the points, 4 + 16 × n bytes; y must
    ''' have at least as many entries as x. Three points take 4 + 48 = 52 bytes.
    ''' </summary>
    Private Sub SetLinearRingToByteArray(x() As Double, y() As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            Dim num_points As Integer = x.Length
            SetIntegerToByteArray(num_points, position, byte_array)
            For i As Integer = 0 To num_points - 1
                SetPointToByteArray(x(i), y(i), position, byte_array)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetLinearRingToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A WKB point is the order byte, the type integer and two doubles, 1 + 4 + 16 = 21 bytes from
    ''' position.
    ''' </summary>
    Friend Sub SetWKBPointToByteArray(x As Double, y As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            ' byte order = 1
            SetByteToByteArray(1, position, byte_array)
            ' type WKB = 1
            SetIntegerToByteArray(sellaTia.Common.enumWKBGeometry.WKBPoint, position, byte_array)
            ' coordinates
            SetDoubleToByteArray(x, position, byte_array)
            SetDoubleToByteArray(y, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetWKBPointToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A line string is a 5-byte header plus the point run from SetLinearRingToByteArray; three
    ''' points need 5 + 52 = 57 bytes.
    ''' </summary>
    Friend Sub SetWKBLineStringToByteArray(x() As Double, y() As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            ' byte order = 1
            SetByteToByteArray(1, position, byte_array)
            ' type WKB = 2
            SetIntegerToByteArray(sellaTia.Common.enumWKBGeometry.WKBLineString, position, byte_array)
            ' coordinates
            SetLinearRingToByteArray(x, y, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetWKBLineStringToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a polygon with exactly one ring, so there are no holes. The header is 1 + 4 + 4 = 9
    ''' bytes, so a four-point ring needs 9 + 4 + 64 = 77 bytes. The ring is written as given, so
    ''' closing it is up to the caller.
    ''' </summary>
    Friend Sub SetWKBPolygonToByteArray(x() As Double, y() As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            ' byte order = 1
            SetByteToByteArray(1, position, byte_array)
            ' type WKB = 3
            SetIntegerToByteArray(sellaTia.Common.enumWKBGeometry.WKBPolygon, position, byte_array)
            ' num LinearRings = 1
            SetIntegerToByteArray(1, position, byte_array)
            ' coordinates
            SetLinearRingToByteArray(x, y, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetWKBPolygonToByteArray", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads four bytes at position in native byte order and advances position before converting.
    ''' If the copy fails, position stays where it was, the error is logged, and the function falls
    ''' out of the Try without a Return, so VB returns 0.
    ''' </summary>
    Friend Function GetIntegerFromByteArray(ByRef position As Integer, byte_array() As Byte) As Integer
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)  ' allocate unmanage memory buffer as size of integer 
        Try
            Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 4)  ' transfer byte array to block of unmanage memory
            position += 4   ' set new position on byte array
            Return CInt(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Integer))) ' transfer unmanage memory block to structure
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetIntegerFromByteArray", ex)
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)    ' release allocated unmanage memory
        End Try

    End Function

    ''' <summary>
    ''' Same as GetIntegerFromByteArray for eight bytes; a failed read returns 0.0 and leaves
    ''' position unchanged.
    ''' </summary>
    Friend Function GetDoubleFromByteArray(ByRef position As Integer, byte_array() As Byte) As Double
        Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(8)  ' allocate unmanage memory buffer as size of double
        Try
            Runtime.InteropServices.Marshal.Copy(byte_array, position, ptr, 8)  ' transfer byte array to block of unmanage memory
            position += 8
            Return CDbl(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Double))) ' transfer unmanage memory block to structure
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetDoubleFromByteArray", ex)
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)    ' release allocated unmanage memory
        End Try
    End Function

    ''' <summary>
    ''' Copies 16 bytes from position into the Guid(Byte()) constructor, advancing position one byte
    ''' at a time. If the array ends early, position has already moved past the bytes read, and the
    ''' function returns the default Guid value after logging.
    ''' </summary>
    Friend Function GetGUIDFromByteArray(ByRef position As Integer, byte_array() As Byte) As System.Guid
        Try
            Dim bGuid(15) As Byte
            For i As Integer = 0 To bGuid.Length - 1
                bGuid(i) = byte_array(position)
                position += 1
            Next
            Return New System.Guid(bGuid)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetGUIDFromByteArray", ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads X then Y through GetDoubleFromByteArray, which returns 0.0 on a failed read, so a
    ''' short array still yields a point object with zero coordinates.
    ''' </summary>
    Private Function GetPointFromByteArray(ByRef position As Integer, byte_array() As Byte) As unEdPoint
        Dim new_point As New unEdPoint
        Try
            new_point.X = GetDoubleFromByteArray(position, byte_array)
            new_point.Y = GetDoubleFromByteArray(position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SetPointToByteArray", ex)
        End Try
        Return new_point
    End Function

    ''' <summary>
    ''' Reads the point count once as the loop bound, then that many points, moving position by 4 +
    ''' 16 × count; a count of 3 consumes 52 bytes. A truncated array yields zero-filled points for
    ''' the missing part rather than a shorter list, because the reads below return 0.0 instead of
    ''' throwing.
    ''' </summary>
    Private Function GetLinearRingFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As List(Of unEdPoint)
        Dim ring_point As New List(Of unEdPoint)
        Try
            Dim new_point As unEdPoint = Nothing
            For i As Integer = 0 To GetIntegerFromByteArray(position, byte_array) - 1
                new_point = GetPointFromByteArray(position, byte_array)
                If new_point IsNot Nothing Then ring_point.Add(new_point)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetLinearRingFromByteArray", ex)
        End Try
        Return ring_point
    End Function

    ''' <summary>
    ''' Starts at position 1, passing over the byte-order byte without checking it, then reads the
    ''' type integer; only type 1 produces a point, and any other type returns Nothing.
    ''' </summary>
    Friend Function GetWKBPointFromByteArray(byte_array() As Byte) As unEdPoint
        Dim new_point As unEdPoint = Nothing
        Try
            ' skip byte order (must be 1)
            Dim position As Integer = 1
            Select Case GetIntegerFromByteArray(position, byte_array)
                Case 1
                    ' wkbPoint
                    new_point = GetPointFromByteArray(position, byte_array)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetWKBPointFromByteArray", ex)
        End Try
        Return new_point
    End Function

    ''' <summary>
    ''' Only type 2 is parsed into the point list; other types return Nothing.
    ''' </summary>
    Friend Function GetWKBLineStringFromByteArray(byte_array() As Byte) As List(Of unEdPoint)
        Dim ring_point As List(Of unEdPoint) = Nothing
        Try
            ' skip byte order (must be 1)
            Dim position As Integer = 1
            Select Case GetIntegerFromByteArray(position, byte_array)
                Case 2
                    ' wkbLineString
                    ring_point = GetLinearRingFromByteArray(position, byte_array)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetWKBLineStringFromByteArray", ex)
        End Try
        Return ring_point
    End Function

    ''' <summary>
    ''' For type 3 the ring count is read and discarded, and only the first ring is parsed, so
    ''' further rings of a polygon are not returned. For an array made by SetWKBPolygonToByteArray,
    ''' position moves from 1 to 5 after the type, to 9 after the ring count and to 13 after the
    ''' point count, then by 16 per point.
    ''' </summary>
    Friend Function GetWKBPolygonFromByteArray(byte_array() As Byte) As List(Of unEdPoint)
        Dim ring_point As List(Of unEdPoint) = Nothing
        Try
            ' skip byte order (must be 1)
            Dim position As Integer = 1
            Select Case GetIntegerFromByteArray(position, byte_array)
                Case 3
                    ' wkbPolygon
                    ' num linearring = 1
                    GetIntegerFromByteArray(position, byte_array)
                    ring_point = GetLinearRingFromByteArray(position, byte_array)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetWKBPolygonFromByteArray", ex)
        End Try
        Return ring_point
    End Function

    ''' <summary>
    ''' One geometry-column entry per table; GetTableGDB_GeomColumns searches a list of these by
    ''' TableName, and the two comparers sort such a list by TableName or ShapeType.
    ''' </summary>
    Friend Structure GDB_GeomColumns
        Dim TableName As String
        Dim ShapeType As Integer
        Dim FieldName, Description As String
    End Structure

    ''' <summary> GDB_GeomColumns.ShapeType codes of a personal geodatabase (the ArcGIS reader's 1, 3, 4). </summary>
    Friend Enum esriGeometryType
        esriGeometryPoint = 1
        esriGeometryPolygon = 4
    End Enum

#End Region

#Region "Creates new unEdService instance"

    ''' <summary>
    ''' Creates the host service once. While unEdService is still Nothing, it loads the assembly
    ''' named "sellaTia", scans its types for one whose simple name is "unEdServis", creates it with
    ''' its parameterless constructor and fetches the object factory from it. When no type has that
    ''' name, both fields stay Nothing without a message. Once the service exists, later calls skip
    ''' all of this.
    ''' </summary>
    Friend Sub CreateInstanceOfUnEdService()
        Try
            If IsNothing(unEdService) Then
                Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.Load("sellaTia")
                If assembly IsNot Nothing Then
                    Dim typesInAsm() As System.Type = assembly.GetTypes
                    For i As Integer = 0 To typesInAsm.Length - 1
                        If String.Equals(typesInAsm(i).Name, "unEdServis") Then
                            ' The factory is read from the new service before the search stops, so
                            ' both fields are filled in the same pass.
                            unEdService = CType(Activator.CreateInstance(typesInAsm(i)), unEdServis)
                            ' object factory
                            objFactory = unEdService.GetObjectFactory()
                            Exit For
                        End If
                    Next
                    assembly = Nothing
                Else
                    MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            ' A message box appears only when the service could not be created; GlobalWriteError
            ' is called in any case but reports nothing while the service is Nothing.
            If unEdService Is Nothing Then
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            GlobalWriteError("unEdImportMain:CreateInstanceOfUnEdService", ex)
        End Try
    End Sub

#End Region

#Region "Language updating for form"

    ''' <summary>
    ''' Sets the form caption from the key "unEd.Import.&lt;form name&gt;.Text" and passes each
    ''' top-level control to UpdateControl, which descends into containers. There is no error
    ''' handling here, so a missing service or a failing lookup throws to the caller.
    ''' </summary>
    Friend Sub UpdateLanguageOfForm(ByRef frmForm As System.Windows.Forms.Form)
        ' update form Text
        frmForm.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.Import.{0}.Text", frmForm.Name))
        ' update all controls on form
        For Each c As System.Windows.Forms.Control In frmForm.Controls
            UpdateControl(frmForm.Name, c)
        Next
    End Sub

    ''' <summary>
    ''' Types are compared exactly with GetType Is, so controls derived from the listed classes are
    ''' skipped. Controls inside containers not listed here, such as a plain Panel, are not reached.
    ''' Text is assigned whatever the service returns, unlike UpdateButtonItem, which keeps the
    ''' designer text when the lookup returns its own key.
    ''' </summary>
    Friend Sub UpdateControl(form_name As String, ByRef c As System.Windows.Forms.Control)
        ' update control
        If c.GetType Is GetType(System.Windows.Forms.Button) OrElse
            c.GetType Is GetType(System.Windows.Forms.Label) OrElse
            c.GetType Is GetType(System.Windows.Forms.CheckBox) OrElse
             c.GetType Is GetType(System.Windows.Forms.RadioButton) Then
            ' For example, control "chkMerge" on form "frmDxf" looks up
            ' "unEd.Import.frmDxf.chkMerge.Text".
            c.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.Import.{0}.{1}.Text", form_name, c.Name))
        ElseIf c.GetType Is GetType(System.Windows.Forms.GroupBox) OrElse
             c.GetType Is GetType(System.Windows.Forms.TabPage) OrElse c.GetType Is GetType(System.Windows.Forms.TableLayoutPanel) Then
            ' Containers get their own text, and then each child is handled recursively with the
            ' same form name, so keys stay flat per form regardless of nesting depth.
            c.Text = unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.Import.{0}.{1}.Text", form_name, c.Name))
            For Each c1 As System.Windows.Forms.Control In c.Controls
                UpdateControl(form_name, c1)
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.TabControl) Then
            ' Tab pages are reached through TabPages and handled by the TabPage branch above,
            ' which also translates their children.
            For Each tabPage As System.Windows.Forms.TabPage In CType(c, System.Windows.Forms.TabControl).TabPages
                UpdateControl(form_name, tabPage)
            Next
        ElseIf c.GetType Is GetType(System.Windows.Forms.ToolStrip) Then
            ' Only ToolStripButton items are translated; other strip items keep their designer
            ' text.
            For i As Integer = 0 To CType(c, System.Windows.Forms.ToolStrip).Items.Count - 1
                If CType(c, System.Windows.Forms.ToolStrip).Items.Item(i).GetType Is GetType(System.Windows.Forms.ToolStripButton) Then
                    UpdateButtonItem(form_name, CType(CType(c, System.Windows.Forms.ToolStrip).Items.Item(i), System.Windows.Forms.ToolStripButton))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks up Text and ToolTipText separately, and replaces each only when the service returns
    ''' something other than the key it was asked for, so buttons without a translation keep their
    ''' designer values.
    ''' </summary>
    Friend Sub UpdateButtonItem(form_name As String, ByRef tsb As System.Windows.Forms.ToolStripButton)
        Dim det_name As String = String.Format("unEd.Import.{0}.{1}.Text", form_name, tsb.Name)
        Dim det_value As String = unEdService.GetLanguageCorrectTextOfItem(det_name)
        If Not String.Equals(det_value, det_name) Then tsb.Text = det_value
        det_name = String.Format("unEd.Import.{0}.{1}.ToolTipText", form_name, tsb.Name)
        det_value = unEdService.GetLanguageCorrectTextOfItem(det_name)
        If Not String.Equals(det_value, det_name) Then tsb.ToolTipText = det_value
    End Sub

#End Region

#Region "Application setting"

    ''' <summary>
    ''' Reads "unEdImport.xml" from the service's application data folder and copies values onto the
    ''' setting fields above. Each child element of the root is matched by element name, and its
    ''' "value" attribute is converted to the field's type. An empty value or an unknown element
    ''' leaves the field unchanged, and a missing file leaves all defaults. Since the loop runs in
    ''' file order, a repeated element takes its last value.
    ''' </summary>
    Friend Sub LoadApplicationSettings()
        Try
            Dim strAppSettingDirectory As String = unEdService.GetDirectoryName_SpecialFolderApplicationData()
            Dim appSettingFile As String = My.Computer.FileSystem.CombinePath(strAppSettingDirectory, "unEdImport.xml")
            If My.Computer.FileSystem.FileExists(appSettingFile) Then
                Dim xmlApp As New XmlDocument
                xmlApp.Load(appSettingFile)
                ' reading file content
                Dim xmlNodeMain As XmlNode = xmlApp.DocumentElement
                ' A matched child without a "value" attribute makes Attributes("value") Nothing,
                ' so the read throws, is logged and stops the loop, and the elements after it are
                ' not read. Comment nodes match no case and are passed over.
                For i As Integer = 0 To xmlNodeMain.ChildNodes.Count - 1
                    Select Case xmlNodeMain.ChildNodes.Item(i).Name
                        Case "DXF_SystemTextEncodingCodePage"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then DXF_SystemTextEncodingCodePage = CInt(det_value)
                        Case "DXF_BulgeVertexesDistance"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            ' StringToNumber makes the text parse in the current culture before
                            ' CSng converts it. Under a "." culture, "0,5" fails as it is, is
                            ' unchanged by the "." step and becomes "0.5" at the "," step, giving
                            ' 0.5.
                            If det_value.Length > 0 Then DXF_BulgeVertexesDistance = CSng(StringToNumber(det_value))
                        Case "DXF_PolygonizeLineStringFirstLastPointDistance"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then DXF_PolygonizeLineStringFirstLastPointDistance = CSng(StringToNumber(det_value))
                        Case "TXT_SystemTextEncodingCodePage"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then TXT_SystemTextEncodingCodePage = CInt(det_value)
                        Case "Entity_InsertBlock_as_MarkStylePoint"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            ' CBool takes "True", "False" or a number; other text throws and ends
                            ' the loop through the Catch.
                            If det_value.Length > 0 Then Entity_InsertBlock_as_MarkStylePoint = CBool(det_value)
                        Case "DxfFilesReading_UseGdal"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then DxfFilesReading_UseGdal = CBool(det_value)
                        Case "GDAL_DXF_EncodingPageName"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then GDAL_DXF_EncodingPageName = det_value
                        Case "GDAL_DXF_TranslateEscapeSequences"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then GDAL_DXF_TranslateEscapeSequences = CBool(det_value)
                        Case "GDAL_DXF_MergeBlockGeometries"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then GDAL_DXF_MergeBlockGeometries = CBool(det_value)
                        Case "GDAL_VectorFilesUpdateTextFromDatabase"
                            Dim det_value As String = xmlNodeMain.ChildNodes.Item(i).Attributes("value").Value
                            If det_value.Length > 0 Then GDAL_VectorFilesUpdateTextFromDatabase = CBool(det_value)
                    End Select
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:LoadApplicationSettings", ex)
        End Try
    End Sub

#End Region

#Region "System dialogues"

    ''' <summary>
    ''' Shows an open dialog whose filter comes from translated resource keys chosen by WhatType,
    ''' and returns the chosen paths, or an empty list on cancel or error. Types 0 and 14 allow
    ''' several files; 14 reuses the filter of type 12, and a WhatType outside 0 to 15 gets no
    ''' filter. The folder of the first chosen file becomes the service's active directory and the
    ''' next starting folder.
    ''' </summary>
    Friend Function ShowOpenFileDialogue(WhatType As Short) As List(Of String)
        Dim selectedFiles As New List(Of String)
        Try
            Dim dfsd As New System.Windows.Forms.OpenFileDialog
            With dfsd
                .Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_title")
                .Multiselect = False
                If WhatType = 0 Then
                    ' The five pieces are joined with nothing in between, so each translated piece
                    ' must carry its own "|" where needed; Filter rejects text that does not
                    ' alternate description and pattern.
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_0_filter_1") + unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_0_filter_2") +
                                unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_0_filter_3") + unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_0_filter_4") +
                                unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_0_filter_5")
                    .Multiselect = True
                ElseIf WhatType = 1 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_1_filter")
                ElseIf WhatType = 2 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_2_filter")
                ElseIf WhatType = 3 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_3_filter_1") + unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_3_filter_2")
                ElseIf WhatType = 4 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_4_filter_1") + unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_4_filter_2")
                ElseIf WhatType = 5 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_5_filter")
                ElseIf WhatType = 6 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_6_filter")
                ElseIf WhatType = 7 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_7_filter")
                ElseIf WhatType = 8 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_8_filter")
                ElseIf WhatType = 9 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_9_filter")
                ElseIf WhatType = 10 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_10_filter")
                ElseIf WhatType = 11 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_11_filter")
                ElseIf WhatType = 12 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_12_filter")
                ElseIf WhatType = 13 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_13_filter")
                ElseIf WhatType = 14 Then
                    ' Type 14 shares the file types of type 12 but allows several files to be
                    ' chosen.
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_12_filter")
                    .Multiselect = True
                ElseIf WhatType = 15 Then
                    .Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.open_15_filter")
                End If
                ' FilterIndex is 1-based, so 1 selects the first description and pattern pair.
                .FilterIndex = 1
                .CheckFileExists = True
                'try to use active project path
                strApplicationPath = unEdService.ActiveDirectory
                If strApplicationPath.Length < 1 Then strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .InitialDirectory = strApplicationPath
            End With
            If dfsd.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' With Multiselect on, FileNames holds every chosen path; otherwise FileName holds
                ' the single one.
                If dfsd.Multiselect Then
                    For i As Integer = 0 To dfsd.FileNames.Length - 1
                        selectedFiles.Add(dfsd.FileNames(i))
                    Next
                Else
                    selectedFiles.Add(dfsd.FileName)
                End If
                ' The list has at least one entry here because the dialog returned OK with
                ' CheckFileExists on.
                strApplicationPath = My.Computer.FileSystem.GetFileInfo(selectedFiles(0)).DirectoryName
                unEdService.ActiveDirectory = strApplicationPath
            End If
            dfsd.Dispose()
            dfsd = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:ShowOpenFileDialogue", ex)
        End Try
        Return selectedFiles
    End Function

    ''' <summary>
    ''' Shows a folder browser starting at the service's active directory, or at the project file's
    ''' folder when that directory does not exist, or at the Personal folder when the path is still
    ''' empty. On OK the chosen folder is stored as the active directory. On cancel the returned
    ''' text is the starting folder, not an empty string.
    ''' </summary>
    Friend Function ShowFolderBrowserDialog(strTitle As String) As String
        Dim selectedPath As String = String.Empty
        Try
            Dim dfsd As New System.Windows.Forms.FolderBrowserDialog
            dfsd.Description = strTitle
            dfsd.RootFolder = Environment.SpecialFolder.MyComputer
            With dfsd
                'try to use active project path setting as initial directory
                selectedPath = unEdService.ActiveDirectory
                If Not My.Computer.FileSystem.DirectoryExists(selectedPath) Then
                    ' GetFileInfo does not require the project file to exist, so DirectoryName
                    ' comes from the project path text alone.
                    Dim projInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(unEdService.GetProjectName)
                    If projInfo IsNot Nothing Then selectedPath = projInfo.DirectoryName
                End If
                If selectedPath.Length < 1 Then selectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .SelectedPath = selectedPath
            End With
            If dfsd.ShowDialog = Windows.Forms.DialogResult.OK Then
                selectedPath = dfsd.SelectedPath
                unEdService.ActiveDirectory = selectedPath
            End If
            dfsd.Dispose()
        Catch ex As Exception
            GlobalWriteError("unEdSystemDialogues:ShowFolderBrowserDialog", ex)
        End Try
        Return selectedPath
    End Function

#End Region

#Region "Graphic Objects Fix"

    ''' <summary>
    ''' Copies source into target through IColor.Copy, so target keeps its own object and only its
    ''' content changes.
    ''' </summary>
    Public Sub CopyColorToObject(ByVal source As IColor, ByRef target As IColor)
        Try
            With target
                .Copy(source)
            End With
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:CopyColorToObject", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies source into the brush's fore color, or into its back color when IsForeColor is False,
    ''' then assigns that color back, so the change goes through the property setter and not only
    ''' into the object the getter returned.
    ''' </summary>
    Public Sub CopyColorToObject(ByVal source As IColor, ByRef target As IBrush, Optional IsForeColor As Boolean = True)
        Try
            With target
                Dim brg_fc As IColor = .ForeColor
                Dim brg_bc As IColor = .BackColor
                If IsForeColor Then
                    brg_fc.Copy(source)
                    .ForeColor = brg_fc
                Else
                    brg_bc.Copy(source)
                    .BackColor = brg_bc
                End If
            End With
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:CopyColorToObject", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the pen: copy into its current color, then assign it back.
    ''' </summary>
    Public Sub CopyColorToObject(ByVal source As IColor, ByRef target As IPen)
        Try
            With target
                Dim pen_cr As IColor = .Color
                pen_cr.Copy(source)
                .Color = pen_cr
            End With
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:CopyColorToObject", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the font color.
    ''' </summary>
    Public Sub CopyColorToObject(ByVal source As IColor, ByRef target As IFont)
        Try
            With target
                Dim fnt_cr As IColor = .Color
                fnt_cr.Copy(source)
                .Color = fnt_cr
            End With
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:CopyColorToObject", ex)
        End Try
    End Sub

#End Region

#Region "Reflection Functions"

    ''' <summary>
    ''' Wraps one point in a list for the factory and returns a feature with a fresh point style
    ''' rather than the table's DefaultStyle; index and strUnEdID go to the factory unchanged. There
    ''' is no error handling, and objFactory must already exist.
    ''' </summary>
    Friend Function CreateNewPointFeature(index As Integer, strUnEdID As String, pt As unEdPoint) As IFeature
        Dim graphicPointList As New List(Of unEdPoint)
        graphicPointList.Add(pt)
        Dim newGeometry As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, graphicPointList)
        Dim styNew As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
        Dim newFeature As IFeature = objFactory.GetNewFeature(newGeometry, index, strUnEdID)
        newFeature.Style = styNew
        Return newFeature
    End Function

    ''' <summary>
    ''' Builds an edge feature from pt_list as given, with a fresh edge style.
    ''' </summary>
    Friend Function CreateNewEdgeFeature(index As Integer, strUnEdID As String, pt_list As List(Of unEdPoint)) As IFeature
        Dim newGeometry As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, pt_list)
        Dim styNew As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
        Dim newFeature As IFeature = objFactory.GetNewFeature(newGeometry, index, strUnEdID)
        newFeature.Style = styNew
        Return newFeature
    End Function

    ''' <summary>
    ''' Builds a region feature from pt_list as given, with a fresh polygon style; the point list is
    ''' passed on unchanged, so any closing of the ring is not done here.
    ''' </summary>
    Friend Function CreateNewRegionFeature(index As Integer, strUnEdID As String, pt_list As List(Of unEdPoint)) As IFeature
        Dim newGeometry As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, pt_list)
        Dim styNew As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
        Dim newFeature As IFeature = objFactory.GetNewFeature(newGeometry, index, strUnEdID)
        newFeature.Style = styNew
        Return newFeature
    End Function

    ''' <summary>
    ''' Refreshes the extents of each feature's graphic object first and then those of the table
    ''' itself. A Nothing table, a Nothing feature list or an empty table is left untouched,
    ''' including the table's own extent.
    ''' </summary>
    Friend Sub RefreshExtendOfFeaturesInTable(ByRef sTable As IFeatureTable)
        If sTable IsNot Nothing AndAlso sTable.Features IsNot Nothing Then
            Dim feature_count As Integer = sTable.Features.Count
            If feature_count > 0 Then
                feature_count -= 1
                For i As Integer = 0 To feature_count
                    sTable.Features(i).GraphicObject.ExtendsRefresh()
                Next
                sTable.ExtendsRefresh()
            End If
        End If
    End Sub

#End Region

#Region "Conversion Functions"

    ''' <summary>
    ''' Turns a value into text for an SQL statement. Numbers have the current culture's decimal
    ''' separator replaced by ".", so 3.5 under a "," culture becomes "3,5" and then "3.5".
    ''' Non-numeric values come back as their ToString text, and a Nothing value gives an empty
    ''' string after the logged error.
    ''' </summary>
    Friend Function GetSQLFormOfNumber(obj As Object) As String
        Dim strResult As String = String.Empty
        Try
            strResult = obj.ToString()
            If IsNumeric(obj) Then
                Dim strDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                If strResult.Contains(strDecimalSeparator) Then strResult = strResult.Replace(strDecimalSeparator, ".")
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetSQLFormOfNumber", ex)
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' Returns text, not a number. Text that already parses without thousands separators (so "0,5"
    ''' under en-US is not 5) is returned unchanged. Otherwise ".", "," and "#" are replaced in turn
    ''' by the culture separator, stopping at the first form that parses; the replacements accumulate.
    ''' With "," as separator, "3#75" becomes "3,75". Text that never parses comes back with all three
    ''' replacements applied.
    ''' </summary>
    Friend Function StringToNumber(strText As String) As String
        ' A Nothing strText fails the first TryParse, then Replace throws, and Nothing is returned
        ' after logging.
        Try
            Dim strDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim strNewDecimalSeparators() As String = {".", ",", "#"}
            Dim dblTest As Double = 0.0
            If Not Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblTest) Then
                For i As Integer = 0 To strNewDecimalSeparators.Length - 1
                    strText = strText.Replace(strNewDecimalSeparators(i), strDecimalSeparator)
                    If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, dblTest) Then Exit For
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:StringToNumber", ex)
        End Try
        Return strText
    End Function

    ''' <summary>
    ''' Splits characters into base letters and combining marks with FormD, drops the marks and
    ''' recombines with FormC, so "Černá" becomes "Cerna". Letters with no decomposition, such as
    ''' "ł" or "ß", pass through unchanged. There is no error handling, so a Nothing input throws to
    ''' the caller.
    ''' </summary>
    Friend Function RemoveDiacritismFromText(input_text As String) As String
        Dim text_normalized As String = input_text.Normalize(System.Text.NormalizationForm.FormD)
        Dim strBuilder As New System.Text.StringBuilder
        For i As Integer = 0 To text_normalized.Length - 1
            If System.Globalization.CharUnicodeInfo.GetUnicodeCategory(text_normalized.Chars(i)) <> System.Globalization.UnicodeCategory.NonSpacingMark Then
                strBuilder.Append(text_normalized.Chars(i))
            End If
        Next
        Return strBuilder.ToString.Normalize(System.Text.NormalizationForm.FormC)
    End Function

    ''' <summary>
    ''' Parses text as Double after StringToNumber has adjusted its separators, so "1,234" under a
    ''' "." culture becomes "1.234" and yields 1.234, not 1234. Text that still does not parse, such
    ''' as "abc", returns fail_return_value.
    ''' </summary>
    Friend Function StringToDouble(strValue As String, Optional fail_return_value As Double = 0.0) As Double
        Dim dblDet As Double = fail_return_value
        If Not Double.TryParse(StringToNumber(strValue), dblDet) Then
            dblDet = fail_return_value
        End If
        Return dblDet
    End Function

    ''' <summary>
    ''' Returns the installed encoding whose CodePage equals intCodePage, found by a linear scan of
    ''' Encoding.GetEncodings. A value of -1, or a code page with no match, leaves Encoding.Default,
    ''' whose value depends on the runtime and system settings.
    ''' </summary>
    Friend Function SelectEncoding(Optional intCodePage As Integer = -1) As System.Text.Encoding
        Dim activeEncoding As System.Text.Encoding = System.Text.Encoding.Default
        Try
            If intCodePage <> -1 Then
                For Each e As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    If e.CodePage = intCodePage Then
                        activeEncoding = e.GetEncoding
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:SelectEncoding", ex)
        End Try
        Return activeEncoding
    End Function

    ''' <summary>
    ''' Reads a whole text file with the encoding chosen from TXT_SystemTextEncodingCodePage and
    ''' splits it into lines. A byte-order mark in the file overrides that choice, because the
    ''' reader is opened with detection turned on. On any failure, a one-element array holding an
    ''' empty string comes back, the same result as for an empty file.
    ''' </summary>
    Friend Function GetTextFileContentAsStringArray(strFile As String) As String()
        Try
            ' https://docs.microsoft.com/en-us/dotnet/api/system.text.encoding.codepage
            ' https://en.wikipedia.org/wiki/Windows_code_page
            ' https://docs.microsoft.com/en-us/windows/win32/intl/code-pages
            ' https://en.wikipedia.org/wiki/Code_page_1250
            Dim usedEncoding As System.Text.Encoding = SelectEncoding(TXT_SystemTextEncodingCodePage)
            Dim sFileReader As New System.IO.StreamReader(strFile, usedEncoding, True)
            ' Lines are split on Environment.NewLine, so on Windows a file with bare "\n" endings
            ' comes back as one element, and a final line break adds an empty last element. The
            ' newline text has no regex metacharacters, so Regex.Split matches it literally.
            Dim strFileContent As String() = System.Text.RegularExpressions.Regex.Split(sFileReader.ReadToEnd(), Environment.NewLine)
            sFileReader.Close()
            sFileReader.Dispose()
            Return strFileContent
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetTextFileContentAsStringArray", ex)
        End Try
        Return New String() {""}
    End Function

#End Region

#Region "Error Handle Function"

    ''' <summary>
    ''' Forwards an error to the service under the source name "unEd.Import", together with the
    ''' procedure label and optional extra text; until CreateInstanceOfUnEdService has succeeded the
    ''' call does nothing.
    ''' </summary>
    Friend Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "")
        If unEdService IsNot Nothing Then unEdService.ReportError("unEd.Import", ProcedureName, ex, AddInfo)
    End Sub

#End Region

End Module
