Imports OSGeo
Imports System.Collections.Generic
Imports sellaTia.TypeLib

Module unEdExportByGdal

#Region "Private variables"
    'with global variables execution is is faster as passing arguments insied functions
    'optimize performance for about 8%
    Private dict_uzel As Dictionary(Of String, String) = Nothing
    Private dict_usek As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Column names are upper-cased before they are compared with this list, so the match ignores
    ''' case. Changing this list changes both the layer fields and the values written.
    ''' </summary>
    Private unEdSystemColumns() As String = New String() {"OBJECTID", "ENABLED", "FROM_FEATURE", "FROM_FEATURE_ADDRESS", "TO_FEATURE", "TO_FEATURE_ADDRESS", "SHAPE", "STYLE", "DATUM"}
#End Region

    ''' <summary>
    ''' Save features from specified tables to the vector file with specified file extension
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <param name="lstOfTables"></param>
    ''' <param name="strFileExtension"></param>
    ''' <param name="MapPlanName"></param>
    ''' <param name="boolSelectedOnly"></param>
    ''' <remarks>we need gdal 1.11.X and higher</remarks>
    Friend Sub GeneralVectorDriverFileSave(ByVal strPath As String, ByVal lstOfTables As List(Of String), ByVal strFileExtension As String, Optional ByVal MapPlanName As String = "", Optional ByVal boolSelectedOnly As Boolean = False)

        'when use X86 compiled version on x64 OS then app.config was unchaged, and Gdal has problem with Proj.db
        'so we 100% checkc if GDal is usable.
        If unEdExportMain.unEdService.IsGdalUsable = False Then Exit Sub

        'select OGR Driver with selected file type
        Dim drv As Ogr.Driver = GetDriverByFileExtension(strFileExtension.ToUpper)

        ' An extension with no matching driver exports nothing and shows no message.
        If drv Is Nothing Then Exit Sub

        Dim uNedTables As Dictionary(Of String, IFeatureTable)
        uNedTables = unEdExportMain.unEdService.Tables

        'define source feature class
        Dim sTable As IFeatureTable = Nothing

        Dim ds As Ogr.DataSource = Nothing

        'DGN and DXF have only one file in what can be exist mane layers
        If strFileExtension.ToUpper.Equals("DGN") OrElse strFileExtension.ToUpper.Equals("DXF") Then

            'set additional driver options(TAB/MIF coordinate system ..)
            'In case of TAB/MIF all *.tab or *.mif must be deleted
            ds = GetDataSourceWithOptions(strPath, strFileExtension.ToUpper, drv)

            If Not ds Is Nothing Then

                'Create layer
                Dim layer As Ogr.Layer = Nothing

                '---For all selected tables---
                For i As Integer = 0 To lstOfTables.Count - 1

                    ' A table name that is not a key of Tables throws here and stops the export of
                    ' the remaining tables.
                    sTable = uNedTables(lstOfTables(i))
                    layer = ds.CreateLayer(lstOfTables(i), Nothing, GetGeometryTypeFromFeatureTable(sTable), New String() {})

                    ' The attribute flag 0 means DGN and DXF layers get geometry only, with no
                    ' fields. MapPlanName is passed only here.
                    If Not layer Is Nothing Then FillLayerByFeatures(layer, sTable, 0, MapPlanName, boolSelectedOnly)

                Next

                ' Flushing and disposing must come after all layers are filled, because every
                ' layer lives in this one data source.
                ds.FlushCache()
                ds.Dispose()

            End If

        Else

            'for all other formats (one filew feor each layer)
            Dim layer As Ogr.Layer = Nothing

            '---For all selected tables---
            For i As Integer = 0 To lstOfTables.Count - 1

                'creates file for each table
                ds = GetDataSourceWithOptions(System.String.Format("{0}.{1}",
                                                                    My.Computer.FileSystem.CombinePath(strPath, lstOfTables(i)), strFileExtension.ToLower), strFileExtension.ToUpper, drv)

                ' If the data source cannot be created, only this table is skipped, and the loop
                ' goes on with the next one.
                If Not ds Is Nothing Then

                    'define source feature class
                    sTable = uNedTables(lstOfTables(i))

                    'TAB and MIF formats:
                    If strFileExtension.ToUpper.Equals("TAB") OrElse strFileExtension.ToUpper.Equals("MIF") Then

                        'OGR enforces a mandatory 1024 bytes buffer for each record so BOUNDS it's necessary
                        'it will be after (layer)
                        'get extends of (already filtered) features in current featute table 
                        'unEDPoint(Xmin, Ymin, xmax,Ymax)
                        Dim fds As String() = New String() {String.Format("BOUNDS={0},{1},{2},{3}", unEdExportMain.GetSQLFormOfNumber(sTable.Extends.Xmin),
                                                                          unEdExportMain.GetSQLFormOfNumber(sTable.Extends.Ymin),
                                                                          unEdExportMain.GetSQLFormOfNumber(sTable.Extends.Xmax),
                                                                          unEdExportMain.GetSQLFormOfNumber(sTable.Extends.Ymax))}

                        ' BOUNDS takes the extent of the table from Extends, formatted by
                        ' GetSQLFormOfNumber.
                        layer = ds.CreateLayer(lstOfTables(i), Nothing, GetGeometryTypeFromFeatureTable(sTable), fds)

                    Else

                        layer = ds.CreateLayer(lstOfTables(i), Nothing, GetGeometryTypeFromFeatureTable(sTable), New String() {})

                    End If

                    ' The flag 1 means per-file formats get fields and values. MapPlanName is not
                    ' passed here.
                    If Not layer Is Nothing Then FillLayerByFeatures(layer, sTable, 1, String.Empty, boolSelectedOnly)

                    ds.FlushCache()
                    ds.Dispose()

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' return GDAL driver.
    ''' Important: in case of TAB we are return MITAB driver
    ''' </summary>
    ''' <param name="strFileExtensionToUpper"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDriverByFileExtension(ByVal strFileExtensionToUpper As String) As Ogr.Driver

        'get gdal driver
        Dim drv As Ogr.Driver = Ogr.Ogr.GetDriverByName(strFileExtensionToUpper)

        ' The extension is first tried as the driver name. Only TAB, MIF and SHP have a fallback,
        ' and any other unknown extension returns Nothing.
        If drv Is Nothing Then

            Select Case strFileExtensionToUpper

                Case "TAB", "MIF"

                    drv = Ogr.Ogr.GetDriverByName("MITAB")

                Case "SHP"

                    drv = Ogr.Ogr.GetDriverByName("ESRI Shapefile")

            End Select

        End If

        Return drv

    End Function

    ''' <summary>
    ''' for TAB and MIF it delete files.
    ''' for TAB and MIF it add FORMAT option with strFileExtensionToUpper value
    ''' </summary>
    ''' <param name="strFileName">string: full file path of destination file</param>
    ''' <param name="strFileExtensionToUpper">string: file extension</param>
    ''' <param name="drv">Ogr.Driver: destination format driver</param>
    ''' <returns>Ogr.DataSource</returns>
    ''' <remarks>Drivers that require FORMAT option: MITAB</remarks>
    Private Function GetDataSourceWithOptions(ByVal strFileName As String, ByVal strFileExtensionToUpper As String, ByVal drv As Ogr.Driver) As Ogr.DataSource

        unEdExportMain.unEdService.ClearStatus()
        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") & strFileName)

        'alwyas delete existing file with different extensions
        '-----for TAB IT MUST BE-----
        If My.Computer.FileSystem.FileExists(strFileName) Then
            ' Only the file with this exact name is removed, into the recycle bin. Companion files
            ' with other extensions stay.
            FileIO.FileSystem.DeleteFile(strFileName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
        End If

        Dim sds As Ogr.DataSource = Nothing

        '-----for TAB IT MUST BE-----
        If drv.GetName.Equals("MITAB") Then
            'mitab driver is special TABLE format
            Dim fds As String() = New String() {String.Format("FORMAT={0}", strFileExtensionToUpper)}
            ' FORMAT tells MITAB whether to write TAB or MIF, because one driver handles both.
            sds = drv.CreateDataSource(strFileName, fds)
        ElseIf Not drv.GetName.Equals("") Then
            'write other formats
            sds = drv.CreateDataSource(strFileName, New String() {})
        End If

        ' Returns Nothing when the driver name is empty or the data source cannot be created.
        ' Callers check for this.
        Return sds

    End Function

    ''' <summary>
    ''' TextovyBod is exported as a point like Bod. Any other feature type maps to wkbUnknown.
    ''' </summary>
    Private Function GetGeometryTypeFromFeatureTable(ByVal sTable As IFeatureTable) As Ogr.wkbGeometryType

        If sTable.FeatureType = enumFeatureType.Point Then
            Return Ogr.wkbGeometryType.wkbPoint
        ElseIf sTable.FeatureType = enumFeatureType.enumText Then
            Return Ogr.wkbGeometryType.wkbPoint
        ElseIf sTable.FeatureType = enumFeatureType.Edge Then
            Return Ogr.wkbGeometryType.wkbLineString
        ElseIf sTable.FeatureType = enumFeatureType.Region Then
            Return Ogr.wkbGeometryType.wkbPolygon
        Else
            Return Ogr.wkbGeometryType.wkbUnknown
        End If

    End Function

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="lr">Ogr.Layer: destination layer</param>
    ''' <param name="sTable">IFeatureTable: source feature table</param>
    ''' <param name="boolAttributesYesNo"></param>
    ''' <param name="MapPlanName"></param>
    ''' <param name="boolSelectedOnly"></param>
    ''' <remarks></remarks>
    Private Sub FillLayerByFeatures(ByRef lr As Ogr.Layer, ByVal sTable As IFeatureTable, ByVal boolAttributesYesNo As Boolean, Optional ByVal MapPlanName As String = "", Optional ByVal boolSelectedOnly As Boolean = False)

        'boolAttributesYesNo - case of GDB - yes
        'MapPlanName only for DGN (Bentley specific)
        'BoolSelectedOnly - only features that are Selected=True
        If boolAttributesYesNo Then

            'we can excute dictionary fillin only once because we dont deal with the App is closing
            If dict_uzel Is Nothing Then FillEnglishVersionColumnNames()

            'Fills attributes difinition in layer
            FillLayerAttributeStructure(lr, sTable)

        End If

        'only enabled and (if used) selected features
        Dim strSql As String = "ENABLED=True"
        ' This text is the filter passed to SelectFeatures. Only enabled features are exported,
        ' and only selected ones when asked.
        If boolSelectedOnly = True Then strSql += " and SELECTED=True"

        'gets feature list of current table (all object of current table)
        Dim lstOfFeatures As List(Of IFeature) = sTable.SelectFeatures(strSql)

        ' With no matching features the layer stays empty, but its fields were already created
        ' above.
        If lstOfFeatures.Count > 0 Then

            Dim ft As Ogr.Feature = Nothing
            Dim g As Ogr.Geometry = Nothing
            Dim intLastIndex As Integer = lstOfFeatures.Count - 1
            Dim j As Integer = 0

            unEdExportMain.unEdService.ProgressValue(j)

            For i As Integer = 0 To intLastIndex

                ' Progress is reported only when the whole percent changes. For 250 features, i =
                ' 5 gives 2. The last value sent is CInt(100 * (n - 1) / n), so with 4 features it
                ' ends at 75, not 100.
                If CInt(100 * i / (intLastIndex + 1)) <> j Then
                    j = CInt(100 * i / (intLastIndex + 1))
                    unEdExportMain.unEdService.ProgressValue(j)
                End If

                ' Each feature is built from the layer definition, so the fields must exist before
                ' this line.
                ft = New Ogr.Feature(lr.GetLayerDefn)
                If boolAttributesYesNo Then FillFeatureAttributes(ft, lstOfFeatures(i))

                'creating geometry is important the same for all file types
                g = GetFeatureGeometry(lstOfFeatures(i))

                'must be independent from geometry object
                If Not g Is Nothing Then
                    ' OGR returns 0 on success. A feature whose geometry cannot be set is skipped
                    ' without a message, and the loop goes on.
                    If ft.SetGeometry(g) = 0 Then
                        lr.CreateFeature(ft)
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Filling attributes informations definition for new layer
    ''' Field defininitions is equal to current FeatureClass definition
    ''' </summary>
    ''' <param name="lr">Ogr.Layer: destination layer</param>
    ''' <param name="sTable">IFeatureTable: source feature table</param>
    ''' <remarks></remarks>
    Private Sub FillLayerAttributeStructure(ByRef lr As Ogr.Layer, ByVal sTable As IFeatureTable)

        'GET LANG MARK
        Dim strLang As String = unEdExportMain.unEdService.GetLanguageMark

        'choose edited table in current map document and get datatable definition
        Dim dt As DataTable = sTable.DataTable

        'works for duplicated columns
        If dt.Columns.Count > 0 Then

            Dim df As Ogr.FieldDefn = Nothing
            Dim strColumnName As String = String.Empty

            For cls As Integer = 0 To dt.Columns.Count - 1

                'sCol represent single column of data table
                Dim sCol As DataColumn = dt.Columns(cls)

                'ADDS ONLY ATTRIBUTES THAT IS NOT system field (shape, etc..) 
                If (Not unEdSystemColumns.Contains(dt.Columns(cls).ColumnName.ToUpper)) Then

                    'CONVERT NAMES OF COLUMN TO ENGLISH OR LEAVE CZECH
                    'that days we need english version for CZ
                    If strLang.Equals("CS") Then
                        ' For the Czech language the original names are kept. Otherwise known
                        ' names are translated.
                        strColumnName = sCol.ColumnName
                    Else
                        strColumnName = ReplaceColumnNameByEnglishVersion(sCol.ColumnName)
                    End If

                    '-------------------Poslat funkci, ktera vrati spravny typ sloupce------------------
                    'by default we put only text etc.. out and all attributes as text.
                    ' "BOOLEAN", "SHORT", "INT", "INTEGER", "INT32"
                    Select Case sCol.DataType.FullName
                        Case "System.String"

                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTString)
                            ' The string field width follows the MaxLength of the column.
                            df.SetWidth(sCol.MaxLength)

                        Case "System.Int64"

                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTInteger64)

                        Case "System.Int32", "System.Int16", "System.Boolean"

                            ' Int16, Int32 and Boolean all share the 32-bit integer field type.
                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTInteger)

                        Case "System.Double", "System.Single"

                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTReal)

                        Case "System.Date", "System.DateTime"

                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTDate)

                        Case Else

                            df = New Ogr.FieldDefn(strColumnName, Ogr.FieldType.OFTString)
                            ' Unlisted types become text fields of width 20.
                            df.SetWidth(20)

                    End Select

                    ' The second argument lets the driver approve an approximate field, so it may
                    ' shorten or change the name instead of failing. That is why
                    ' FillFeatureAttributes also tries a cut name.
                    lr.CreateField(df, 1)

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Loops all attributes of uNed features and sets them to GDAL-style feature
    ''' </summary>
    ''' <param name="gdal_f">Ogr.Feature: destination feature</param>
    ''' <param name="uned_f">IFeature: source feature</param>
    ''' <remarks></remarks>
    Private Sub FillFeatureAttributes(ByRef gdal_f As Ogr.Feature, ByVal uned_f As IFeature)

        'GET ALL COLUMNS OF CURRENT DATATABLE WITHOUT DOUBLED COLUMNS
        Dim dt As DataTable = uned_f.Parent.DataTable
        Dim strLang As String = unEdExportMain.unEdService.GetLanguageMark

        'works for duplicated columns
        If dt.Columns.Count > 0 Then

            ' -1 means the field is not found in the output layer.
            Dim intColumnIndex As Integer = -1

            'ADD EXISTING ATTRIBUTES WITH VALUES
            '---import each parameter of feature object---
            For cls As Integer = 0 To dt.Columns.Count - 1

                Dim sCol As DataColumn = dt.Columns(cls)

                ' DBNull values are skipped, so their field stays unset in the output feature.
                ' System columns are skipped with the same upper-case test as in
                ' FillLayerAttributeStructure, so both methods agree on the field set.
                If (Not unEdSystemColumns.Contains(dt.Columns(cls).ColumnName.ToUpper)) AndAlso
                    (Not String.Equals(uned_f.DataRow.Item(cls).GetType.FullName, "System.DBNull")) Then
                    'import only attributes with text
                    'System.DBNull is the type of empty value

                    'the field is named as FillLayerAttributeStructure named it: cz, or en unless the language is CS
                    Dim strColumnName As String = If(strLang.Equals("CS"), sCol.ColumnName, ReplaceColumnNameByEnglishVersion(sCol.ColumnName))
                    intColumnIndex = gdal_f.GetFieldIndex(strColumnName)
                    'in case of source en version (is a text column) gdal field length can be problem
                    '(gdal field length 30, uned 35))
                    If intColumnIndex < 0 AndAlso strColumnName.Length > 10 Then
                        ' When the name is not found and is longer than 10 characters, the field
                        ' is looked up again by its first 10 characters. This matches field names
                        ' that a format such as shapefile cut to 10 characters when the field was
                        ' created, for example "c_system_odvodneni" becomes "c_system_o".
                        intColumnIndex = gdal_f.GetFieldIndex(strColumnName.Substring(0, 10))
                    End If

                    If intColumnIndex > -1 Then

                        Select Case sCol.DataType.FullName

                            Case "System.String"

                                gdal_f.SetField(intColumnIndex, uned_f.DataRow.Item(cls).ToString)

                            Case "System.Int32", "System.Boolean"

                                ' A Boolean converts to 1 for True and 0 for False, which matches
                                ' the integer field made for it.
                                gdal_f.SetField(intColumnIndex, Convert.ToInt32(uned_f.DataRow.Item(cls)))

                            Case "System.Double", "System.Single"

                                gdal_f.SetField(intColumnIndex, Convert.ToDouble(uned_f.DataRow.Item(cls)))

                            Case "System.DateTime"

                                Dim i_date As DateTime = Convert.ToDateTime(uned_f.DataRow.Item(cls))
                                ' Only whole seconds are written, so milliseconds are dropped.
                                gdal_f.SetField(intColumnIndex, i_date.Year, i_date.Month, i_date.Day, i_date.Hour, i_date.Minute, i_date.Second, 0) 'The 0 value is UTC (Universal Time Coordinated) meaning that no conversion. 

                            ' Covers every other type, including Int16 and Int64 values, which are
                            ' written as text. The text is cut to MaxLength unless MaxLength is
                            ' -1, which means no limit.
                            Case Else

                                Dim strValue As String = uned_f.DataRow.Item(cls).ToString
                                If sCol.MaxLength > -1 AndAlso strValue.Length > sCol.MaxLength Then strValue = strValue.Substring(0, sCol.MaxLength)
                                gdal_f.SetField(intColumnIndex, strValue)

                        End Select

                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Creates list of points vertexes for one feature
    ''' </summary>
    ''' <param name="uned_f">IFeature: feature</param>
    ''' <returns>Ogr.Geometry: 3D geometry</returns>
    ''' <remarks></remarks>
    Private Function GetFeatureGeometry(ByVal uned_f As IFeature) As Ogr.Geometry

        'GET VERTEXES OF CURRENT FEATURE
        Dim lstVertexPoints As List(Of unEdPoint) = uned_f.GraphicObject.Vertexes
        ' The geometry type comes from the parent table. A point uses only the first vertex, so an
        ' empty vertex list throws here. wkbUnknown returns an empty geometry.
        Dim ogr_geometry_type As Ogr.wkbGeometryType = GetGeometryTypeFromFeatureTable(uned_f.Parent)

        '---Create Geometry object---
        Dim geom As New Ogr.Geometry(ogr_geometry_type)

        If ogr_geometry_type = Ogr.wkbGeometryType.wkbPoint Then

            '---add point to ENCL---
            geom.AddPoint(lstVertexPoints(0).X, lstVertexPoints(0).Y, lstVertexPoints(0).Z)

        ElseIf ogr_geometry_type = Ogr.wkbGeometryType.wkbLineString Then
            '---export poliline (LINESTRING, except polygon)---
            For i As Integer = 0 To lstVertexPoints.Count - 1
                '---add point to vLine---
                geom.AddPoint(lstVertexPoints(i).X, lstVertexPoints(i).Y, lstVertexPoints(i).Z)
            Next

        ElseIf ogr_geometry_type = Ogr.wkbGeometryType.wkbPolygon Then
            '---export polygon---
            '---Create Line object (vLine)
            Dim vLine As New Ogr.Geometry(Ogr.wkbGeometryType.wkbLinearRing)

            For i As Integer = 0 To lstVertexPoints.Count - 1
                '---add point to vLine---
                vLine.AddPoint(lstVertexPoints(i).X,
                    lstVertexPoints(i).Y,
                    lstVertexPoints(i).Z)
            Next

            '---add point to vLine if poly is not enclosed---
            If unEdExportMain.PointToPointDistance(lstVertexPoints(0), lstVertexPoints(lstVertexPoints.Count - 1)) > 0.01 Then
                ' If the first and last vertex are more than 0.01 apart, the first vertex is added
                ' again to close the ring. For example, (0,0),(10,0),(10,10) becomes 4 points
                ' ending at (0,0). A gap of 0.01 or less is left as it is.
                vLine.AddPoint(lstVertexPoints(0).X,
                        lstVertexPoints(0).Y,
                        lstVertexPoints(0).Z)
            End If

            '---add ring (vLine) to polygon---
            geom.AddGeometry(vLine)

        End If

        Return geom

    End Function

    ''' <summary>
    ''' it check name and return english or czech version
    ''' </summary>
    ''' <param name="cz_column_name">string: original column name=key</param>
    ''' <returns>string: final column name</returns>
    ''' <remarks></remarks>
    Private Function ReplaceColumnNameByEnglishVersion(ByVal cz_column_name As String) As String

        Dim res As String = String.Empty

        ' The node names are checked before the section names. The lookup is case-sensitive, so
        ' "sklon" gives "slope" but "SKLON" stays unchanged.
        If dict_uzel.ContainsKey(cz_column_name) = True Then

            res = dict_uzel(cz_column_name)

        ElseIf dict_usek.ContainsKey(cz_column_name) = True Then

            res = dict_usek(cz_column_name)

        Else

            ' A name found in neither dictionary is returned unchanged.
            res = cz_column_name

        End If

        Return res

    End Function

    ''' <summary>
    ''' Fill dictionaries with czech and english columnn names of arguments values 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillEnglishVersionColumnNames()

        ' Each dictionary is built only while it is still Nothing, so repeated calls never Add a
        ' key twice.
        If dict_uzel Is Nothing Then

            dict_uzel = New Dictionary(Of String, String)
            dict_uzel.Add("c_tvar", "c_shape")
            dict_uzel.Add("sirka", "width")
            dict_uzel.Add("delka", "length")
            dict_uzel.Add("dno", "invert")

            '-----------------------------CITELNE: nazev sloupce je terrain ale jeho popisek pouzitelny soubor je teren------------------------------------------
            dict_uzel.Add("teren", "terrain")
            dict_uzel.Add("staniceni", "chainage")
            dict_uzel.Add("c_system_odvodneni", "netw_type")
            dict_uzel.Add("c_stav", "c_state")
            dict_uzel.Add("rok", "year")
            dict_uzel.Add("c_oblast", "c_street")
            dict_uzel.Add("poznamka", "note")

        End If

        If dict_usek Is Nothing Then

            dict_usek = New Dictionary(Of String, String)
            dict_usek.Add("c_profil_typ", "prof_type")
            dict_usek.Add("c_profil_nazev", "prof_name")
            dict_usek.Add("vyska", "height")
            dict_usek.Add("c_material", "material")
            dict_usek.Add("sklon", "slope")
            dict_usek.Add("vtok", "in_level")
            dict_usek.Add("vytok", "out_level")
            dict_usek.Add("c_stoka", "c_sewer")
            dict_usek.Add("c_povodi", "c_catchm")

        End If

    End Sub

End Module
