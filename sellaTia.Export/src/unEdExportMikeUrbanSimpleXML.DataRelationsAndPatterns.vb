' Builds the XML "Group" elements for data relations, patterns and pattern profiles, plus the
' cross-section profile rows, for a simple XML export. Each group builder names the group, adds a
' metadata element from a column/type/unit table, then walks the enabled rows of the c_data table
' (and, for relations, river junctions with SUB_TYPE 1 or 2). Each row goes to a helper that
' returns or appends "R" elements into a shared "Rows" element, which is attached only if it has
' children. The groups come in pairs that share keys: ms_Tab/ms_TabD join on MUID = TabID, and the
' ms_DPPattern, ms_DPPatternD and ms_DPProfile groups all list the same c_data rows with typ=5.
' Progress is reported through unEdService.ProgressValue, and errors are logged by
' GlobalWriteError with the group still returned.
Imports System.Xml
Imports sellaTia.TypeLib

Partial Module unEdExportMikeUrbanSimpleXML

    ''' <summary>
    ''' Appends one "R" row per exported profile point of a cross section to xml_rows, with HX/WZ
    ''' pairs and, for cross-section type 7, resistance marks. The rows are either the whole profile
    ''' or the span cut between two levee indexes; the ends of a cut span are levelled with extra
    ''' vertical nodes. Nothing is appended when the section has no vertices or
    ''' FillCrossSectionSpecification yields no HX data.
    ''' </summary>
    Private Sub CreateProfileDataElement_FromRiverCrossSections(ByVal xmlDoc As XmlDocument, ByVal cross_section As IFeature, ByRef xml_rows As XmlElement)
        If (cross_section.GraphicObject.Vertexes.Count > 0) Then
            Dim hx_data As Single() = Nothing
            Dim wz_data As Single() = Nothing
            Dim index_min_wz As Integer = -1
            Dim index_bed_left_water_level As Integer = -1
            Dim index_bed_right_water_level As Integer = -1
            ' FillCrossSectionSpecification fills the arrays and the three indexes by reference;
            ' an index left at -1 means that point was not found, and the marks and cut logic
            ' below test against -1.
            FillCrossSectionSpecification(cross_section, hx_data, wz_data, index_min_wz, index_bed_left_water_level, index_bed_right_water_level)
            ' wz_data is used as parallel to hx_data, index for index, from here on.
            If (hx_data IsNot Nothing) AndAlso (hx_data.Count > 0) Then
                ' The shift reference is the lowest WZ unless a left bed water level index exists.
                ' Example: wz {5, 2, 3, 6} with left index 2 gives a shift of 3, so the point at 2
                ' is written as -1.
                Dim level_shift As Single = wz_data.Min
                If index_bed_left_water_level > -1 Then level_shift = wz_data(index_bed_left_water_level)
                Dim xml_row As XmlElement = Nothing
                ' The global setting is overwritten, not just read, so every later cross section
                ' and any other reader of MUSimpleXML_CrossSectionType sees 4. Only type 7 adds
                ' the RelRes/Marks attributes below.
                If (unEdExportMain.MUSimpleXML_CrossSectionType <> 4) AndAlso (unEdExportMain.MUSimpleXML_CrossSectionType <> 7) Then unEdExportMain.MUSimpleXML_CrossSectionType = 4 'muss sein
                With xmlDoc
                    ' Last point index, used only by the uncut branch.
                    Dim i As Integer = hx_data.Count - 1
                    ' The cut branch needs the setting on, both indexes found, and index_min_wz
                    ' before index_bed_right_water_level. In every other case the full profile is
                    ' written.
                    If unEdExportMain.MUSimpleXML_CutCrossSectionBetweenLevees And index_min_wz <> -1 AndAlso index_bed_right_water_level <> -1 AndAlso index_min_wz < index_bed_right_water_level Then
                        ' sqn numbers the rows across the optional first node, the loop and the
                        ' optional closing node, so Sqn stays consecutive whichever extra nodes
                        ' appear.
                        Dim sqn As Integer = 1
                        ' Cleared when the extra first node takes mark 1, so the loop's first row
                        ' does not repeat it.
                        Dim ResistanceFirstMark As Boolean = True
                        Dim ResistanceGmlLastMark As Boolean = False
                        ' LastWZ ends as the higher of the two span ends, and the flag is set when
                        ' the right end is the higher or equal one. Example: ends 2 and 4 give
                        ' LastWZ 4 with the flag set; ends 5 and 3 give LastWZ 5 with the flag
                        ' clear.
                        Dim LastWZ As Single = wz_data(index_min_wz)     '= beginning
                        If LastWZ <= wz_data(index_bed_right_water_level) Then
                            LastWZ = wz_data(index_bed_right_water_level)
                            ResistanceGmlLastMark = True
                        End If
                        ' When the left end is lower, a node at the left end's HX, raised to
                        ' LastWZ, is written first so both sides reach the same level. Example:
                        ' ends 2 and 4 give an extra node (HX(min), 4) as Sqn 1, and the loop
                        ' starts at Sqn 2.
                        If wz_data(index_min_wz) < LastWZ Then
                            'first node (parallel)
                            xml_row = .CreateElement("R")
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", cross_section.sellaTiaID))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", sqn.ToString))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(hx_data(index_min_wz))))
                            ' The shift applies to the raised level too, so extra nodes stay
                            ' consistent with the loop rows.
                            If unEdExportMain.MUSimpleXML_ShiftCrossSectionInvertToZero Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(LastWZ - level_shift)))
                            Else
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(LastWZ)))
                            End If
                            ' Type 7 puts mark 1 on this extra node.
                            If unEdExportMain.MUSimpleXML_CrossSectionType = 7 Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "RelRes", "1"))
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "1"))
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "1"))
                                ResistanceFirstMark = False
                            End If
                            xml_rows.AppendChild(xml_row)
                            sqn += 1
                        End If
                        ' The original points of the span, inclusive at both ends, in their stored
                        ' order.
                        For j As Integer = index_min_wz To index_bed_right_water_level
                            xml_row = .CreateElement("R")
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", cross_section.sellaTiaID))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", sqn.ToString))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(hx_data(j))))
                            If unEdExportMain.MUSimpleXML_ShiftCrossSectionInvertToZero Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(wz_data(j) - level_shift)))
                            Else
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(wz_data(j))))
                            End If
                            If unEdExportMain.MUSimpleXML_CrossSectionType = 7 Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "RelRes", "1"))
                                ' Marks are tested in order 1, 2, 3, so a point matching several
                                ' indexes gets only the first applicable mark. A left bed index
                                ' outside the span never produces mark 2 here.
                                If j = index_min_wz AndAlso ResistanceFirstMark <> False Then
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "1"))
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "1"))
                                ElseIf j = index_bed_left_water_level Then
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "2"))
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "2"))
                                ElseIf j = index_bed_right_water_level Then
                                    ' Mark 3 goes on the loop's last row only when that row is not the
                                    ' lower end. Otherwise the closing row after the loop carries
                                    ' it, so it appears exactly once.
                                    If ResistanceGmlLastMark Then
                                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "3"))
                                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "4"))
                                    End If
                                End If
                            End If
                            xml_rows.AppendChild(xml_row)
                            sqn += 1
                        Next
                        ' Mirror of the first node: when the right end is lower, a closing node at
                        ' the right end's HX, raised to LastWZ, carries mark 3 with MarksValue 4.
                        ' Example: ends 5 and 3 add (HX(right), 5) as the last row. With equal
                        ' ends neither extra node is written.
                        If wz_data(index_bed_right_water_level) < LastWZ Then
                            xml_row = .CreateElement("R")
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", cross_section.sellaTiaID))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", sqn.ToString))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(hx_data(index_bed_right_water_level))))
                            If unEdExportMain.MUSimpleXML_ShiftCrossSectionInvertToZero Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(LastWZ - level_shift)))
                            Else
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(LastWZ)))
                            End If
                            If unEdExportMain.MUSimpleXML_CrossSectionType = 7 Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "RelRes", "1"))
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "3"))
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "4"))
                            End If
                            xml_rows.AppendChild(xml_row)
                        End If
                    Else
                        ' Uncut branch: every point, with Sqn j+1. Mark 3 carries MarksValue 3
                        ' here, unlike the 4 used in the cut branch.
                        For j As Integer = 0 To i
                            xml_row = .CreateElement("R")
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", cross_section.sellaTiaID))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", (j + 1).ToString))
                            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(hx_data(j))))
                            If unEdExportMain.MUSimpleXML_ShiftCrossSectionInvertToZero Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(wz_data(j) - level_shift)))
                            Else
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(wz_data(j))))
                            End If
                            If unEdExportMain.MUSimpleXML_CrossSectionType = 7 Then
                                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "RelRes", "1"))
                                If j = index_min_wz Then
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "1"))
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "1"))
                                ElseIf j = index_bed_left_water_level Then
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "2"))
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "2"))
                                ElseIf j = index_bed_right_water_level Then
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Marks", "3"))
                                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MarksValue", "3"))
                                End If
                            End If
                            xml_rows.AppendChild(xml_row)
                        Next
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the ms_Tab group with one row per exportable data relation from c_data and one per
    ''' qualifying river junction. The TypeNo written here is what the unit expressions in ms_TabD
    ''' look up.
    ''' </summary>
    Private Function CreateDataRelationTableElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_Tab"))

            'hlavicka
            Dim mde(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                    {"MUID", "Text(40)", String.Empty}, _
                                    {"TypeNo", "Short Integer", String.Empty}, _
                                    {"Description", "Text(100)", String.Empty}}

            ' Each metadata entry is column name, column type and unit. Units are empty for this
            ' table.
            Dim UrbanElement As XmlElement = CreateMetadataElement(xmlDoc, mde)
            xml_group.AppendChild(UrbanElement)

            'data
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")
            Dim xml_row As XmlElement = Nothing

            Dim low_i As Integer = 0
            Dim high_i As Integer = 0
            Dim rows() As System.Data.DataRow

            ' Each enabled c_data row yields at most one row; lookup types yield none.
            rows = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True")

            If rows.Length > 0 Then
                ' Fetched once per call and reused by every row, to choose between the plain and
                ' regulation TypeNo.
                Dim list_of_regulation_ids As List(Of String) = GetListOfLinkRegulationFunctionIDs()

                high_i = rows.Length - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    xml_row = CreateDataRelationTableElement_FromDataStructureTable(xmlDoc, rows(i), list_of_regulation_ids)
                    ' Nothing comes back for skipped lookup types, so those rows leave no trace.
                    If (xml_row IsNot Nothing) Then xml_rows.AppendChild(xml_row)
                Next
            End If

            'RiverJunctions
            Dim junctions As List(Of IFeature) = unEdExportMain.unEdService.Table("r_junction").SelectFeatures("ENABLED=True AND (SUB_TYPE=1 OR SUB_TYPE=2)")
            ' Junction rows follow the c_data rows in the same Rows element, and progress restarts
            ' from 0 for this loop.
            If (junctions IsNot Nothing) AndAlso (junctions.Count > 0) Then


                high_i = junctions.Count - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    xml_row = CreateDataRelationTableElement_FromRiverJunctions(xmlDoc, junctions(i))
                    If (xml_row IsNot Nothing) Then xml_rows.AppendChild(xml_row)
                Next
            End If

            ' Rows is attached only here. An exception in either loop therefore leaves the group
            ' with just its name and metadata.
            If xml_rows.HasChildNodes Then xml_group.AppendChild(xml_rows)

        Catch ex As Exception
            ' The error is logged and swallowed, so the caller always gets a group element back.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateDataRelationTableElement", ex, "")
        End Try

        Return xml_group
    End Function

    ''' <summary>
    ''' Maps a c_data row to an ms_TabD-compatible TypeNo and returns its ms_Tab row, or Nothing
    ''' when the type is not exported. The same mapping is repeated in
    ''' CreateDataRelationDataElement_FromDataStructureTable, and the two must stay equal because
    ''' ms_TabD rows are keyed by nazev with their units chosen by this TypeNo.
    ''' </summary>
    Private Function CreateDataRelationTableElement_FromDataStructureTable(ByVal xmlDoc As XmlDocument, ByVal row As System.Data.DataRow, ByVal list_of_regulation_ids As List(Of String)) As XmlElement
        Dim xml_row As XmlElement = Nothing

        Dim type_no As Integer = CInt(row.Item("typ"))
        Dim value_string As String = row.Item("nazev").ToString

        ' Mapping: profil → 31, komparsni_data → 2 (5 if its nazev is a regulation ID), casovy_rad
        ' → 1 (4 if a regulation ID), both lookup types → -1 (skipped). Any other typ value passes
        ' through unchanged.
        If type_no = Datovy_model.prTable.profil Then
            type_no = 31
        ElseIf type_no = Datovy_model.prTable.komparsni_data Then
            type_no = 2
            ' An empty or missing regulation list leaves the plain type.
            If (list_of_regulation_ids IsNot Nothing) AndAlso (list_of_regulation_ids.Count > 0) Then
                If (list_of_regulation_ids.Contains(value_string)) Then
                    type_no = 5
                End If
            End If
        ElseIf type_no = Datovy_model.prTable.casovy_rad Then
            type_no = 1
            If (list_of_regulation_ids IsNot Nothing) AndAlso (list_of_regulation_ids.Count > 0) Then
                If (list_of_regulation_ids.Contains(value_string)) Then
                    type_no = 4
                End If
            End If
        ElseIf type_no = Datovy_model.prTable.LookUp_3D Then
            type_no = -1
        ElseIf type_no = Datovy_model.prTable.LookUp_nD Then
            type_no = -1
        End If

        If (type_no <> -1) Then

            With xmlDoc
                xml_row = .CreateElement("R")

                'Data atributes
                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MUID", row.Item("nazev").ToString))
                ' Description is optional: DBNull in poznamka omits the attribute rather than
                ' writing an empty one.
                xml_row.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", type_no.ToString))

                If (row.Item("poznamka").GetType IsNot GetType(System.DBNull)) Then xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Description", row.Item("poznamka").ToString))
            End With

        End If

        Return xml_row
    End Function

    ''' <summary>
    ''' Junctions are registered with TypeNo 31, the same as profil, so their ms_TabD rows get
    ''' Value3 and the same units. MUID is the junction's sellaTiaID, which must match the TabID
    ''' written by CreateDataRelationDataElement_FromRiverJunction.
    ''' </summary>
    Private Function CreateDataRelationTableElement_FromRiverJunctions(ByVal xmlDoc As XmlDocument, ByVal junction As IFeature) As XmlElement
        Dim xml_row As XmlElement = Nothing

        With xmlDoc
            xml_row = .CreateElement("R")

            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MUID", junction.sellaTiaID))
            xml_row.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "31"))
        End With

        Return xml_row
    End Function

    ''' <summary>
    ''' Builds the ms_TabD group holding the point data of each relation listed in ms_Tab. It uses
    ''' the same c_data filter, junction filter and order, so both tables describe the same set of
    ''' relations.
    ''' </summary>
    Private Function CreateDataRelationDataElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_TabD"))

            'hlavicka
            Dim mde(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                    {"TabID", "Text(40)", String.Empty}, _
                                    {"Sqn", "Long Integer", String.Empty}, _
                                    {"Value1", "Double", "Meter WHERE $ms_Tab#MUID#TabID.TypeNo IN [1,4,6,31,13] &amp; Meter WHERE $ms_Tab#MUID#TabID.TypeNo IN [2,5,15] &amp; CubicMeterPerSecond WHERE $ms_Tab#MUID#TabID.TypeNo IN [3,12,14] &amp; PerCent WHERE $ms_Tab#MUID#TabID.TypeNo =11 &amp; PerCent WHERE $ms_Tab#MUID#TabID.TypeNo =10"}, _
                                    {"Value2", "Double", "CubicMeterPerSecond WHERE $ms_Tab#MUID#TabID.TypeNo IN [1,2,4,5,6,13,14,15] &amp; CubicMeterPerSecondSquare WHERE $ms_Tab#MUID#TabID.TypeNo =3 &amp; Undefined WHERE $ms_Tab#MUID#TabID.TypeNo =10 &amp; PerCent WHERE $ms_Tab#MUID#TabID.TypeNo =11 &amp; OnePerOne WHERE $ms_Tab#MUID#TabID.TypeNo =12 &amp; SquareMeter WHERE $ms_Tab#MUID#TabID.TypeNo = 31"}, _
                                    {"Value3", "Double", "KiloWatt WHERE $ms_Tab#MUID#TabID.TypeNo = 15 &amp; SquareMeter WHERE $ms_Tab#MUID#TabID.TypeNo = 31"}}

            ' Each unit expression picks the unit for Value1, Value2 or Value3 by the TypeNo found
            ' in ms_Tab through TabID = MUID. Value3 has a unit only for TypeNo 15 and 31.
            Dim UrbanElement As XmlElement = CreateMetadataElement(xmlDoc, mde)
            xml_group.AppendChild(UrbanElement)

            'data
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")

            Dim low_i As Integer = 0
            Dim high_i As Integer = 0
            Dim rows() As System.Data.DataRow

            rows = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True")

            If rows.Length > 0 Then
                ' Needed here too, because TypeNo decides whether Value3 is written.
                Dim list_of_regulation_ids As List(Of String) = GetListOfLinkRegulationFunctionIDs()

                high_i = rows.Length - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    CreateDataRelationDataElement_FromDataStructureTable(xmlDoc, rows(i), list_of_regulation_ids, xml_rows)
                Next
            End If

            'RiverJunctions
            Dim junctions As List(Of IFeature) = unEdExportMain.unEdService.Table("r_junction").SelectFeatures("ENABLED=True AND (SUB_TYPE=1 OR SUB_TYPE=2)")
            ' The junction selection string is identical to the one in
            ' CreateDataRelationTableElement, which keeps ms_Tab and ms_TabD rows paired.
            If (junctions IsNot Nothing) AndAlso (junctions.Count > 0) Then

                high_i = junctions.Count - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    CreateDataRelationDataElement_FromRiverJunction(xmlDoc, junctions(i), xml_rows)
                Next
            End If

            ' As in the table group, Rows is attached only at the end and only when not empty.
            If xml_rows.HasChildNodes Then xml_group.AppendChild(xml_rows)

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateDataRelationDataElement", ex, "")
        End Try

        Return xml_group
    End Function

    ''' <summary>
    ''' Writes one ms_TabD row per data point of a c_data relation, keyed by nazev as TabID. It
    ''' recomputes the same TypeNo as CreateDataRelationTableElement_FromDataStructureTable and
    ''' skips the same lookup types.
    ''' </summary>
    Private Sub CreateDataRelationDataElement_FromDataStructureTable(ByVal xmlDoc As XmlDocument, ByVal row As System.Data.DataRow, ByVal list_of_regulation_ids As List(Of String), ByRef xml_rows As XmlElement)
        Dim xml_row As XmlElement = Nothing

        Dim type_no As Integer = CInt(row.Item("typ"))
        Dim value_string As String = row.Item("nazev").ToString

        If type_no = Datovy_model.prTable.profil Then
            type_no = 31
        ElseIf type_no = Datovy_model.prTable.komparsni_data Then
            type_no = 2
            If (list_of_regulation_ids IsNot Nothing) AndAlso (list_of_regulation_ids.Count > 0) Then
                If (list_of_regulation_ids.Contains(value_string)) Then
                    type_no = 5
                End If
            End If
        ElseIf type_no = Datovy_model.prTable.casovy_rad Then
            type_no = 1
            If (list_of_regulation_ids IsNot Nothing) AndAlso (list_of_regulation_ids.Count > 0) Then
                If (list_of_regulation_ids.Contains(value_string)) Then
                    type_no = 4
                End If
            End If
        ElseIf type_no = Datovy_model.prTable.LookUp_3D Then
            type_no = -1
        ElseIf type_no = Datovy_model.prTable.LookUp_nD Then
            type_no = -1
        End If

        If (type_no <> -1) Then
            Dim x_data As Double() = Nothing
            Dim y_data_1 As Double() = Nothing
            Dim y_data_2 As Double() = Nothing
            ' Nothing is written when GetRelationData returns False. The row count comes from
            ' x_data, and y_data_1 (and y_data_2 for type 31) are indexed by the same position.
            If GetRelationData(row, x_data, y_data_1, y_data_2) Then
                With xmlDoc
                    For i As Integer = 0 To x_data.Length - 1
                        xml_row = .CreateElement("R")

                        'Data atributes
                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "TabID", value_string))
                        ' Sqn starts at 1 for each relation.
                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", (i + 1).ToString))
                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value1", GetSQLFormOfNumber(x_data(i))))
                        xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value2", GetSQLFormOfNumber(y_data_1(i))))
                        ' Only profil relations (TypeNo 31) carry a third value, matching the
                        ' Value3 unit expression.
                        If (type_no = 31) Then xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value3", GetSQLFormOfNumber(y_data_2(i))))

                        xml_rows.AppendChild(xml_row)
                    Next
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the ms_TabD rows for one river junction from three value lists built by
    ''' CommonData.CreateNewObjectGeometryData. No rows are written unless both dno and teren are
    ''' present.
    ''' </summary>
    Private Sub CreateDataRelationDataElement_FromRiverJunction(ByVal xmlDoc As XmlDocument, ByVal junction As IFeature, ByRef xml_rows As XmlElement)
        Dim xml_row As XmlElement = Nothing

        Dim water_level_in As Single = Single.NaN
        ' NaN marks a missing value, which the check below uses to skip the junction.
        If (junction.DataRow.Item("dno").GetType IsNot GetType(System.DBNull)) Then water_level_in = CSng(junction.DataRow.Item("dno"))
        Dim water_level_out As Single = Single.NaN
        If (junction.DataRow.Item("teren").GetType IsNot GetType(System.DBNull)) Then water_level_out = CSng(junction.DataRow.Item("teren"))

        If (Not Single.IsNaN(water_level_in)) AndAlso (Not Single.IsNaN(water_level_out)) Then
            'presuneme UPN terennu na min_vertex:z=0
            ' in => [0]
            'toto pak pootoceni
            ' out = >[npoints]
            Dim PointZstep As Single = 1
            ' Used when sirka is DBNull.
            Dim length As Single = 10
            If (junction.DataRow.Item("sirka").GetType IsNot GetType(System.DBNull)) Then length = CSng(junction.DataRow.Item("sirka"))
            ' Passed values are the height difference teren − dno, the base level dno, the length
            ' and a step of 1. Example: dno 100, teren 103 and no sirka give 3, 100, 10 and 1.
            Dim data As List(Of List(Of Double)) = New CommonData().CreateNewObjectGeometryData(CDbl(water_level_out - water_level_in), CDbl(water_level_in), CDbl(length), CDbl(PointZstep))


            With xmlDoc
                ' data(0) sets the row count, and data(1) and data(2) are read at the same index.
                For i As Integer = 0 To data(0).Count - 1
                    xml_row = .CreateElement("R")

                    'Data atributes
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "TabID", junction.sellaTiaID))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", (i + 1).ToString))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value1", GetSQLFormOfNumber(data(0)(i))))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value2", GetSQLFormOfNumber(data(1)(i))))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Value3", GetSQLFormOfNumber(data(2)(i))))

                    xml_rows.AppendChild(xml_row)
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the ms_DPPattern group with one row per enabled c_data row of typ 5, using poznamka
    ''' as the optional DeltaT.
    ''' </summary>
    Private Function CreatePatternsTableElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_DPPattern"))

            'hlavicka
            Dim mde(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                    {"MUID", "Text(40)", String.Empty}, _
                                    {"DeltaT", "Long Integer", "Minute"}, _
                                    {"Description", "Text(255)", String.Empty}}

            Dim UrbanElement As XmlElement = CreateMetadataElement(xmlDoc, mde)
            xml_group.AppendChild(UrbanElement)

            'data
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")
            Dim xml_row As XmlElement = Nothing

            Dim low_i As Integer = 0
            Dim high_i As Integer = 0
            Dim rows() As System.Data.DataRow

            ' The same typ=5 filter is used by CreatePatternsDataElement and
            ' CreatePatternProfilesTableElement, so all three groups list the same patterns by
            ' nazev.
            rows = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=5")

            If rows.Length > 0 Then
                ' Shared by every row. TryParse resets it to 0 on failure, but the attribute is
                ' written only on success, so no earlier value carries over.
                Dim time_step As Integer = 0

                high_i = rows.Length - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    xml_row = xmlDoc.CreateElement("R")
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MUID", rows(i).Item("nazev").ToString))

                    ' Example: poznamka "15" gives DeltaT 15, while "15 min" or DBNull gives no
                    ' DeltaT attribute.
                    If (rows(i).Item("poznamka").GetType IsNot GetType(System.DBNull)) AndAlso (Integer.TryParse(rows(i).Item("poznamka").ToString, time_step)) Then xml_row.Attributes.Append(CreateAttribute(xmlDoc, "DeltaT", time_step.ToString))

                    'data
                    If (xml_row IsNot Nothing) Then xml_rows.AppendChild(xml_row)
                Next
            End If

            ' An exception in the loop leaves only name and metadata, as Rows is attached after
            ' it.
            If xml_rows.HasChildNodes Then xml_group.AppendChild(xml_rows)

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePatternsTableElement", ex, "")
        End Try

        Return xml_group
    End Function

    ''' <summary>
    ''' Builds the ms_DPPatternD group, delegating each typ=5 c_data row to
    ''' CreatePatternDataElement_FromDataStructureTable for its interval rows.
    ''' </summary>
    Private Function CreatePatternsDataElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_DPPatternD"))

            'hlavicka
            Dim mde(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                    {"PatternID", "Text(40)", String.Empty}, _
                                    {"Sqn", "Long Integer", String.Empty}, _
                                    {"IntervalBegin", "Date", String.Empty}, _
                                    {"IntervalEnd", "Date", String.Empty}, _
                                    {"DPValue", "Double", "OnePerOne"}}

            Dim UrbanElement As XmlElement = CreateMetadataElement(xmlDoc, mde)
            xml_group.AppendChild(UrbanElement)

            'data
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")

            Dim low_i As Integer = 0
            Dim high_i As Integer = 0
            Dim rows() As System.Data.DataRow

            ' Must match the filter in CreatePatternsTableElement, or PatternID values would refer
            ' to patterns absent from ms_DPPattern.
            rows = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=5")

            If rows.Length > 0 Then

                high_i = rows.Length - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    CreatePatternDataElement_FromDataStructureTable(xmlDoc, rows(i), xml_rows)
                Next
            End If

            If xml_rows.HasChildNodes Then xml_group.AppendChild(xml_rows)

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePatternsDataElement", ex, "")
        End Try

        Return xml_group
    End Function

    ''' <summary>
    ''' Writes one ms_DPPatternD row per pattern point. PatternID is nazev, DPValue is x_data, and
    ''' each interval runs from the point's time to that time plus a fixed step.
    ''' </summary>
    Private Sub CreatePatternDataElement_FromDataStructureTable(ByVal xmlDoc As XmlDocument, ByVal row As System.Data.DataRow, ByRef xml_rows As XmlElement)
        Dim xml_row As XmlElement = Nothing


        Dim x_data As Double() = Nothing
        Dim y_data_1 As Double() = Nothing
        Dim y_data_2 As Double() = Nothing
        ' A GetRelationData failure also gives no rows.
        If GetRelationData(row, x_data, y_data_1, y_data_2) AndAlso y_data_1.Length > 1 Then
            ' Step of the first interval, rounded to whole minutes and kept in days, with y_data_1
            ' read as times in days. Example: 0.0 and 0.0416667 give 60 minutes, or 0.0416667
            ' days. Every row uses this one step, so uneven spacing later in the pattern is not
            ' reflected. At least two points are needed; a pattern with fewer gets no rows.
            Dim time_step As Double = Math.Round((y_data_1(1) - y_data_1(0)) * (24 * 60), 0) / (24 * 60)
            Dim dt As Double = 0

            With xmlDoc
                For i As Integer = 0 To x_data.Length - 1
                    xml_row = .CreateElement("R")

                    'Data atributes
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "PatternID", row.Item("nazev").ToString))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", (i + 1).ToString))
                    ' Each start time is rounded to whole minutes independently of the step.
                    ' Math.Round rounds a .5 minute to the nearest even minute.
                    dt = Math.Round((y_data_1(i) * 24 * 60), 0) / (24 * 60)
                    ' TimeSpan.ToString gives "hh:mm:ss", with a "d." prefix once a value reaches
                    ' a full day. Example: 0.25 days gives "06:00:00".
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "IntervalBegin", TimeSpan.FromDays(dt).ToString))
                    dt += time_step
                    ' The end wraps past midnight once. Example: a start of 23:00 with a 60-minute
                    ' step gives 1.0 days, written as "00:00:00". A sum of two days or more keeps
                    ' a day part.
                    If (dt >= 1) Then dt -= 1
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "IntervalEnd", TimeSpan.FromDays(dt).ToString))
                    ' DPValue comes from x_data while the times come from y_data_1, so the two
                    ' arrays are read in parallel.
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "DPValue", GetSQLFormOfNumber(x_data(i))))

                    xml_rows.AppendChild(xml_row)
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the ms_DPProfile group with one row per typ=5 c_data pattern. Each row pairs the
    ''' pattern's nazev with fixed interpolation and data relation codes.
    ''' </summary>
    Private Function CreatePatternProfilesTableElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_DPProfile"))

            'hlavicka
            Dim mde(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                    {"MUID", "Text(40)", String.Empty}, _
                                    {"InterpolationNo", "Short Integer", String.Empty}, _
                                    {"DataRelationNo", "Short Integer", String.Empty}}

            Dim UrbanElement As XmlElement = CreateMetadataElement(xmlDoc, mde)
            xml_group.AppendChild(UrbanElement)

            'data
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")
            Dim xml_row As XmlElement = Nothing

            Dim low_i As Integer = 0
            Dim high_i As Integer = 0
            Dim rows() As System.Data.DataRow

            ' Same filter as the two pattern groups, so each profile MUID matches a pattern.
            rows = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=5")

            If rows.Length > 0 Then

                high_i = rows.Length - 1
                low_i = 0
                unEdExportMain.unEdService.ProgressValue(low_i)

                For i As Integer = 0 To high_i
                    'ukazatel prubehu
                    If CInt((100 * i) / (high_i + 1)) <> low_i Then
                        low_i = CInt((100 * i) / (high_i + 1))
                        unEdExportMain.unEdService.ProgressValue(low_i)
                    End If

                    'data
                    xml_row = xmlDoc.CreateElement("R")
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "MUID", rows(i).Item("nazev").ToString))
                    ' These two codes are constant for every profile row; no data from the c_data
                    ' row affects them.
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "InterpolationNo", "2"))
                    xml_row.Attributes.Append(CreateAttribute(xmlDoc, "DataRelationNo", "3"))

                    'data
                    If (xml_row IsNot Nothing) Then xml_rows.AppendChild(xml_row)
                Next
            End If

            If xml_rows.HasChildNodes Then xml_group.AppendChild(xml_rows)

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePatternProfilesTableElement", ex, "")
        End Try

        Return xml_group
    End Function

End Module
