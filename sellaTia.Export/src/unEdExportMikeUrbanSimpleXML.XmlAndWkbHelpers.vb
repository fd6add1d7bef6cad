' Helpers for an XML export: they build XML elements whose attributes come from name/value string
' lists, encode graphic object geometry as Base64 well-known binary (WKB), and derive data from
' feature rows. Geometry goes from GetWKBStringFromGraphicObject into one of the SetWKB* builders.
' Each builder sizes the buffer and writes a little-endian byte-order flag and geometry type, then
' SetLinearRingToByteArray and SetPointToByteArray append counts and X/Y doubles at a shared
' position cursor passed by reference. Relation curves go the other way, from WKB blobs in data
' row columns through GetRelationDataFromDataRowCell into double arrays.
' FillCrossSectionSpecification turns a cross-section polyline and its linked junction features
' into station and elevation arrays with bank and bottom indices, and the last method groups load
' allocation features by category.
Imports sellaTia
Imports sellaTia.TypeLib

Partial Friend Module unEdExportMikeUrbanSimpleXML

    ''' <summary>
    ''' Builds a Metadata element with one Field child per row of the table, in row order. Column 0
    ''' is the field name, 1 its type and 2 its unit, so the array needs at least three columns; an
    ''' empty table gives an element with no children.
    ''' </summary>
    Private Function CreateMetadataElement(ByVal xmlDoc As System.Xml.XmlDocument, _
                                            ByRef strFieldArr(,) As String) As System.Xml.XmlElement
        Dim xmlElement As System.Xml.XmlElement = xmlDoc.CreateElement("Metadata")
        Dim xmlFieldElement As System.Xml.XmlElement = Nothing
        For i As Integer = 0 To strFieldArr.GetLength(0) - 1
            xmlFieldElement = CreateFieldElement(xmlDoc, _
                                                strFieldArr(i, 0), _
                                                strFieldArr(i, 1), _
                                                strFieldArr(i, 2))
            xmlElement.AppendChild(xmlFieldElement)
        Next i
        Return xmlElement
    End Function

    ''' <summary>
    ''' The Unit attribute is written only when unit is non-empty, so a field without a unit gets
    ''' just Name and Type; unit must not be Nothing, since its Length is read.
    ''' </summary>
    Private Function CreateFieldElement(ByVal xmlDoc As System.Xml.XmlDocument, _
                                        ByVal name As String, _
                                        ByVal type As String, _
                                        ByVal unit As String) As System.Xml.XmlElement
        Dim xmlFieldElement As System.Xml.XmlElement = Nothing

        If unit.Length > 0 Then
            xmlFieldElement = CreateElement(xmlDoc, "Field", _
                                            "Name", name, _
                                            "Type", type, _
                                            "Unit", unit)
        Else
            xmlFieldElement = CreateElement(xmlDoc, "Field", _
                                            "Name", name, _
                                            "Type", type)
        End If
        Return xmlFieldElement
    End Function

    ''' <summary>
    ''' The first string is the element name and the rest are read as attribute name/value pairs,
    ''' with a trailing name that has no value dropped. For example ("Field", "Name", "A", "Type")
    ''' gives len 3: i = 1 adds Name="A", and i = 3 fails 4 &lt;= 3 and adds nothing. At least one
    ''' string must be passed.
    ''' </summary>
    Private Function CreateElement(ByVal xmlDoc As System.Xml.XmlDocument, _
                                   ByVal ParamArray strArr() As String) As System.Xml.XmlElement
        Dim xmlElement As System.Xml.XmlElement = xmlDoc.CreateElement(strArr(0))
        Dim len As System.Int32 = strArr.Length - 1
        For i As Integer = 1 To len Step 2
            If (i + 1) <= len Then
                xmlElement.Attributes.Append(CreateAttribute(xmlDoc, strArr(i), strArr(i + 1)))
            End If
        Next i
        Return xmlElement
    End Function

    Private Function CreateAttribute(ByVal xmlDoc As System.Xml.XmlDocument, _
                                     ByVal name As String, _
                                     ByVal value As String) As System.Xml.XmlAttribute
        Dim xmlAttribute As System.Xml.XmlAttribute = xmlDoc.CreateAttribute(name)
        xmlAttribute.Value = value
        Return xmlAttribute
    End Function

    ''' <summary>
    ''' VerifyXmlChars returns the text unchanged when every character is allowed in XML and throws
    ''' otherwise. On failure the text goes through EncodeName, which escapes characters not allowed
    ''' in an XML name as _xHHHH_ sequences, so more than the invalid characters may change.
    ''' </summary>
    Private Function RemoveNonXMLCharsFromString(ByVal source_string As String) As String
        Try
            Return System.Xml.XmlConvert.VerifyXmlChars(source_string)
        Catch ex As Exception
            Return System.Xml.XmlConvert.EncodeName(source_string)
        End Try
    End Function

    ''' <summary>
    ''' Returns Base64 text of the WKB for points, line strings and polygons, and a point uses only
    ''' its first vertex. Ellipse, box and text objects, any other type, and any exception caught
    ''' here all give an empty string; exceptions are logged.
    ''' </summary>
    Private Function GetWKBStringFromGraphicObject(ByVal graphic_object As IGraphicObject) As String
        Dim wkbString As String = String.Empty
        Try
            ' Starts empty; if a builder fails before resizing it, the Base64 of the empty array
            ' is an empty string.
            Dim byteArray(-1) As Byte
            Select Case graphic_object.Type
                Case enumGraphicObjectType.POINT
                    SetWKBPointToByteArray(graphic_object.Vertexes(0), byteArray)
                    wkbString = System.Convert.ToBase64String(byteArray)
                Case enumGraphicObjectType.UsekObjekt
                    SetWKBLineStringToByteArray(graphic_object.Vertexes, byteArray)
                    wkbString = System.Convert.ToBase64String(byteArray)
                Case enumGraphicObjectType.enumPolygon
                    ' The polygon builder may append a closing vertex to the list it is given.
                    SetWKBPolygonToByteArray(graphic_object.Vertexes, byteArray)
                    wkbString = System.Convert.ToBase64String(byteArray)
                Case enumGraphicObjectType.ELLIPSE, enumGraphicObjectType.BOX, enumGraphicObjectType.enumText
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:GetWKBStringFromGraphicObject", ex, "")
        End Try
        Return wkbString
    End Function

    ''' <summary>
    ''' Writes X then Y through SetDoubleToByteArray, which moves the shared position on. Z is not
    ''' written, so the output is 2D. The buffers sized below reserve 16 bytes per point, matching
    ''' two 8-byte WKB doubles.
    ''' </summary>
    Private Sub SetPointToByteArray(ByVal p As unEdPoint, ByRef position As Int32, ByRef byte_array() As Byte)
        Try
            SetDoubleToByteArray(p.X, position, byte_array)
            SetDoubleToByteArray(p.Y, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:SetPointToByteArray", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the point count followed by every point; line strings and polygon rings both use this
    ''' layout, so callers must size the buffer for 4 + 16 × count bytes from the current position.
    ''' </summary>
    Private Sub SetLinearRingToByteArray(ByVal pt_list As List(Of unEdPoint), ByRef position As Int32, ByRef byte_array() As Byte)
        Try
            Dim len As Int32 = pt_list.Count

            SetIntegerToByteArray(len, position, byte_array)
            For i As Int32 = 0 To len - 1
                SetPointToByteArray(pt_list(i), position, byte_array)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:SetLinearRingToByteArray", ex, "")
        End Try
    End Sub

    Friend Sub SetWKBPointToByteArray(ByVal p As unEdPoint, ByRef byte_array() As Byte)
        Try
            Dim position As Int32 = 0
            ' Upper bound 20 gives 21 bytes: 1 byte-order byte, 4 bytes of geometry type and 16
            ' bytes for X and Y.
            ReDim byte_array(20)

            SetByteToByteArray(enumByteOrder.littleEndian, position, byte_array)
            SetIntegerToByteArray(enumWKBGeometry.WKBPoint, position, byte_array)
            SetPointToByteArray(p, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:GetWKBPointFromByteArray", ex, "")
        End Try
    End Sub

    Friend Sub SetWKBLineStringToByteArray(ByVal pt_list As List(Of unEdPoint), ByRef byte_array() As Byte)
        Try
            Dim position As Int32 = 0
            ' 9 header bytes (byte order, type, point count) plus 16 per point; for 3 points the
            ' upper bound is 9 + 48 - 1 = 56, i.e. 57 bytes.
            ReDim byte_array(9 + 16 * pt_list.Count - 1)

            SetByteToByteArray(enumByteOrder.littleEndian, position, byte_array)
            SetIntegerToByteArray(enumWKBGeometry.WKBLineString, position, byte_array)
            SetLinearRingToByteArray(pt_list, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:SetWKBLineStringToByteArray", ex, "")
        End Try
    End Sub

    Friend Sub SetWKBPolygonToByteArray(ByVal pt_list As List(Of unEdPoint), ByRef byte_array() As Byte)
        Try
            ' Closes the ring when the first and last points are more than 0.01 apart by appending
            ' a copy of the first point, which changes the caller's list. An empty list throws
            ' here and is logged, leaving byte_array as it was passed.
            If PointToPointDistance(pt_list(0), pt_list(pt_list.Count - 1)) > 0.01 Then
                pt_list.Add(New unEdPoint(pt_list(0)))
            End If
            Dim position As Int32 = 0
            ' 13 header bytes (byte order, type, ring count, point count) plus 16 per point; 4
            ' open vertices become 5 after closing, giving 13 + 80 = 93 bytes.
            ReDim byte_array(13 + 16 * pt_list.Count - 1)

            SetByteToByteArray(enumByteOrder.littleEndian, position, byte_array)
            SetIntegerToByteArray(enumWKBGeometry.WKBPolygon, position, byte_array)
            ' Ring count 1: the polygon is written as a single exterior ring with no holes.
            SetIntegerToByteArray(1, position, byte_array)
            SetLinearRingToByteArray(pt_list, position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:SetWKBPolygonToByteArray", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the relation curves of a row, chosen by its typ value, into d1 (and d2), with h as
    ''' the shared second array. Returns True only when every column it needs holds a WKB line
    ''' string; typ values outside 1 to 5 give False.
    ''' </summary>
    Friend Function GetRelationData(ByRef dr As System.Data.DataRow, ByRef h() As Double, ByRef d1() As Double, ByRef d2() As Double) As Boolean
        Dim x(-1) As Double
        Dim y(-1) As Double

        Select Case CInt(dr("typ"))
            Case 1
                ' For typ 1 the columns depend on the project model type: two types need both h1
                ' and h2, one reads h3, and any other type returns False.
                If unEdExportMain.unEdService.GetProjectModelType = enumModelType.mike1d OrElse unEdExportMain.unEdService.GetProjectModelType = enumModelType.mike1dmike2d Then
                    If GetRelationDataFromDataRowCell(dr("h1"), d1, h) Then
                        ' h is the second output here too, so after both decodes it holds what the
                        ' h2 decode left in it, while d1 keeps the h1 result.
                        If GetRelationDataFromDataRowCell(dr("h2"), d2, h) Then
                            Return True
                        End If
                    End If
                ElseIf unEdExportMain.unEdService.GetProjectModelType = enumModelType.mikeUrban Then
                    If GetRelationDataFromDataRowCell(dr("h3"), d1, h) Then
                        Return True
                    End If
                End If
            Case 2, 3
                If GetRelationDataFromDataRowCell(dr("h1"), d1, h) Then
                    Return True
                End If
            Case 4, 5
                If GetRelationDataFromDataRowCell(dr("h1"), d1, h) Then
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' A DBNull cell gives False without touching x and y. Any other value is cast to a Byte array
    ''' and decoded into x and y by GetWKBObjectFromByteArray, and only a line string type counts as
    ''' success.
    ''' </summary>
    Private Function GetRelationDataFromDataRowCell(ByVal cell As Object, ByRef x() As Double, ByRef y() As Double) As Boolean
        If Not cell.GetType Is GetType(System.DBNull) Then
            Dim wkb_geom() As Byte = CType(cell, Byte())
            Dim geom_type As Integer = GetWKBObjectFromByteArray(x, y, wkb_geom)
            If geom_type = enumWKBGeometry.WKBLineString Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Linear search of column 0 with String.Equals, which is ordinal and case-sensitive, so "Name"
    ''' and "name" are different fields.
    ''' </summary>
    Private Function FieldDefinitionArrayContains(ByRef strFieldArr(,) As String, ByVal strColumnName As String) As Boolean
        For i As System.Int32 = 0 To strFieldArr.GetLength(0) - 1
            If strFieldArr(i, 0).Equals(strColumnName) Then
                Return True
            End If
        Next i
        Return False
    End Function
    ''' <summary>
    ''' Fills a station and elevation for every vertex of a cross-section polyline and finds the
    ''' vertices matching its linked junctions: bottom (SubType 1 or 2) into middle_index, left bank
    ''' (3) and right bank (4). Indices stay -1 when nothing matches. With fewer than two vertices
    ''' nothing is filled and the arrays are left as passed.
    ''' </summary>
    Friend Sub FillCrossSectionSpecification(ByVal cross_section As IFeature, ByRef x_distances() As Single, ByRef z_elevation() As Single,
                                             ByRef left_index As Int32, ByRef middle_index As Int32, ByRef right_index As Int32)
        left_index = -1
        middle_index = -1
        right_index = -1
        ' This is the last vertex index, used as the upper bound of both arrays.
        Dim max_dist As Int32 = cross_section.GraphicObject.Vertexes.Count - 1
        If max_dist > 0 Then
            ReDim x_distances(max_dist)
            ReDim z_elevation(max_dist)

            Dim xs_junctions As List(Of IFeature) = Nothing
            ' Fetches enabled junction features whose c_r_cross_section equals this section's ID;
            ' quotes in the ID are doubled so it stays a valid filter literal.
            xs_junctions = unEdExportMain.unEdService.Table("r_junction").SelectFeatures(String.Format("ENABLED=true and c_r_cross_section='{0}'", Replace(Convert.ToString(cross_section.sellaTiaID), "'", "''")))
            Dim temp_length As System.Double = 0
            Dim dno As System.Single = 0
            For i As Int32 = 0 To max_dist
                z_elevation(i) = cross_section.GraphicObject.Vertexes(i).Z
                If i = 0 Then
                    x_distances(i) = 0
                Else
                    temp_length = PointToPointDistance(cross_section.GraphicObject.Vertexes(i), cross_section.GraphicObject.Vertexes(i - 1))
                    ' Stations are running sums of PointToPointDistance between neighbouring
                    ' vertices, rounded to 3 decimals at each step; distances 5.0004 and 4.9998
                    ' give stations 0, 5 and 10.
                    x_distances(i) = Math.Round(x_distances(i - 1) + temp_length, 3)
                End If

                'hladame lavy a pravy bod brehovej ciary
                If Not xs_junctions Is Nothing AndAlso xs_junctions.Count > 0 Then
                    For j = 0 To xs_junctions.Count - 1
                        ' A junction matches this vertex when its first vertex lies within 0.1 of
                        ' it; every junction is tested against every vertex, so one junction can
                        ' match several vertices.
                        temp_length = PointToPointDistance(cross_section.GraphicObject.Vertexes(i), xs_junctions(j).GraphicObject.Vertexes(0))
                        If temp_length < 0.1F Then
                            If xs_junctions(j).SubType = 1 OrElse xs_junctions(j).SubType = 2 Then
                                If Not xs_junctions(j).DataRow("dno").GetType Is GetType(System.DBNull) Then
                                    dno = xs_junctions(j).DataRow("dno")
                                Else
                                    dno = Single.NaN
                                End If
                                ' The bottom is accepted when dno is null or within 0.01 of the
                                ' vertex elevation; if several vertices qualify, the last one
                                ' along the section wins because later iterations overwrite
                                ' middle_index.
                                If Single.IsNaN(dno) OrElse Math.Abs(dno - z_elevation(i)) < 0.01F Then
                                    middle_index = i
                                End If
                            ElseIf xs_junctions(j).SubType = 3 Then
                                If Not xs_junctions(j).DataRow("teren").GetType Is GetType(System.DBNull) Then
                                    dno = xs_junctions(j).DataRow("teren")
                                Else
                                    dno = Single.NaN
                                End If
                                If Single.IsNaN(dno) OrElse Math.Abs(dno - z_elevation(i)) < 0.01F Then
                                    If left_index <> -1 Then    'vyberieme body s najvacsim z (nan)
                                        ' Strictly greater, so among matching vertices with equal
                                        ' elevation the earliest is kept.
                                        If z_elevation(i) > z_elevation(left_index) Then
                                            left_index = i
                                        End If
                                    Else
                                        left_index = i
                                    End If

                                End If
                            ElseIf xs_junctions(j).SubType = 4 Then
                                If Not xs_junctions(j).DataRow("teren").GetType Is GetType(System.DBNull) Then
                                    dno = xs_junctions(j).DataRow("teren")
                                Else
                                    dno = Single.NaN
                                End If
                                If Single.IsNaN(dno) OrElse Math.Abs(dno - z_elevation(i)) < 0.01F Then
                                    If right_index <> -1 Then    'vyberieme body s najvacsim z (nan)
                                        ' Same rule as the left bank: the highest elevation wins
                                        ' and ties keep the first vertex along the section.
                                        If z_elevation(i) > z_elevation(right_index) Then
                                            right_index = i
                                        End If
                                    Else
                                        right_index = i
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next i
            'Shift
            If middle_index >= 0 Then
                ' Shifts stations so the bottom vertex sits at 0 and points before it are
                ' negative; stations 0, 5, 10 with middle_index 1 become -5, 0, 5. Without a
                ' bottom match the stations stay measured from the first vertex.
                Dim shift As System.Single = x_distances(middle_index)
                For i As Int32 = 0 To max_dist
                    x_distances(i) = Math.Round(x_distances(i) - shift, 3)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' ListOfFeatures must hold at least one feature, whose table decides whether a LoadCategoryNo
    ''' column exists; without that column all output lists are left untouched.
    ''' </summary>
    Private Sub GetCategoriesAndPattersListsFromLoadAllocations(ByRef ListOfFeatures As List(Of IFeature), ByRef ListOfLoadCategoryNo As List(Of Int32), ByRef ListOfLoadCategoryName As List(Of String), ByRef ListOfPatternProfileID As List(Of String))
        Dim strPattern As String = String.Empty
        Dim intCategory As Int32 = 0
        If ListOfFeatures(0).DataRow.Table.Columns.Contains("LoadCategoryNo") Then
            For i As Int32 = 0 To ListOfFeatures.Count - 1
                If Not ListOfFeatures(i).DataRow("LoadCategoryNo").GetType Is GetType(System.DBNull) Then
                    If Int32.TryParse(ListOfFeatures(i).DataRow("LoadCategoryNo").ToString, intCategory) Then
                        ' Created only when Nothing, so a list passed in keeps its entries and new
                        ' distinct categories are appended in first-seen order; null and
                        ' non-integer values are skipped.
                        If ListOfLoadCategoryNo Is Nothing Then ListOfLoadCategoryNo = New List(Of Int32)
                        If Not ListOfLoadCategoryNo.Contains(intCategory) Then ListOfLoadCategoryNo.Add(intCategory)
                    End If
                End If
            Next i
            If Not ListOfLoadCategoryNo Is Nothing AndAlso ListOfLoadCategoryNo.Count > 0 Then
                ' The name and pattern lists are replaced and kept index-aligned with
                ' ListOfLoadCategoryNo. Each name defaults to the category number as text and each
                ' pattern to an empty string.
                ListOfLoadCategoryName = New List(Of String)
                ListOfPatternProfileID = New List(Of String)
                For i As Int32 = 0 To ListOfLoadCategoryNo.Count - 1
                    ListOfLoadCategoryName.Add(ListOfLoadCategoryNo(i).ToString)
                    ListOfPatternProfileID.Add(String.Empty)
                Next i
                If unEdExportMain.unEdService.Tables.ContainsKey("msCLoadType") Then
                    Dim kodlist_row() As DataRow = Nothing
                    For i As Int32 = 0 To ListOfLoadCategoryNo.Count - 1
                        ' code_value is compared with the number as a quoted literal; the name is
                        ' replaced only when exactly one code row matches and its code_name is not
                        ' null.
                        kodlist_row = unEdExportMain.unEdService.Table("msCLoadType").DataTable.Select(String.Format("code_value='{0}'", ListOfLoadCategoryNo(i)))
                        If Not kodlist_row Is Nothing AndAlso kodlist_row.Length = 1 Then
                            If Not kodlist_row(0)("code_name").GetType Is GetType(System.DBNull) Then
                                ListOfLoadCategoryName(i) = kodlist_row(0)("code_name").ToString
                            End If
                        End If
                    Next
                End If
                ' For each category the pattern is the first non-empty c_ts_nazev among its
                ' features in list order. An empty value leaves the slot empty, so later features
                ' are still tried, and Exit For ends the feature loop once a value is stored.
                For i As Int32 = 0 To ListOfLoadCategoryNo.Count - 1
                    For j As Int32 = 0 To ListOfFeatures.Count - 1
                        If Not ListOfFeatures(j).DataRow("LoadCategoryNo").GetType Is GetType(System.DBNull) Then
                            If Int32.TryParse(ListOfFeatures(j).DataRow("LoadCategoryNo").ToString, intCategory) Then
                                If intCategory.Equals(ListOfLoadCategoryNo(i)) Then
                                    If Not ListOfFeatures(j).DataRow("c_ts_nazev").GetType Is GetType(System.DBNull) Then
                                        strPattern = ListOfFeatures(j).DataRow("c_ts_nazev").ToString
                                        If ListOfPatternProfileID(i).Length < 1 Then
                                            ListOfPatternProfileID(i) = strPattern
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next j
                Next i
            End If
        End If
    End Sub
End Module
