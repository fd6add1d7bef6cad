' Builds an XML document whose root "mu" element holds a series of "Group" elements, one per
' exported table, and saves it to the given file. SaveMikeUrbanSimpleXMLFile fixes the order of
' the groups: material, profiles, data relations, patterns, topology, domain lists, nodes, links,
' pumps, weirs, orifices, catchments, and finally the node inflow boundary and item groups. Each
' section sets a status text and brackets its work with StartProgress and EndProgress. Most table
' builders follow one pattern: a Group carrying a Name attribute, a metadata child built from a
' two-dimensional string array, then a Rows element of "R" children whose attributes hold column
' values. The profile builders merge rows from the sewer profile table and the river cross-section
' features, and each builder logs its own exceptions through GlobalWriteError.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports sellaTia.Common.Language
Imports sellaTia.Common.Style
Imports sellaTia.Common.Data
Imports sellaTia.Common.Data.SewerProfiles
Imports Dhi.DefaultValues

Partial Friend Module unEdExportMikeUrbanSimpleXML

    ''' <summary>
    ''' Save data to MUSimpleXML within MIKE Urban format file
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <remarks></remarks>
    Public Sub SaveMikeUrbanSimpleXMLFile(ByVal strFileName As String, _
                                          Optional boolSelectionOnly As Boolean = False)
        ' The whole export sits in one Try, and Save is its last step, so any exception that
        ' reaches this level means no file is written; the error is only logged.
        Try
            ' An empty file name skips the export without any message, and a Nothing name throws
            ' on Length, which the Catch below logs.
            If strFileName.Length > 0 Then
                'OPTIONAL ATTRIBUTES - STRUCTURE
                Dim dictPointAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictLinkAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictPumpAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictWeirAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictOrificeAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictCatchmentAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                Dim dictPointInflowAllOptionalAttributes As Dictionary(Of String, DataColumn) = Nothing
                ' All seven column maps start as Nothing and are passed here before being handed
                ' on to the node, link, pump, weir, orifice, catchment and point inflow builders;
                ' the catchment map is used by two builders.
                LoadOptionalAttributesStructureFile(dictPointAllOptionalAttributes, _
                                                    dictLinkAllOptionalAttributes, _
                                                    dictPumpAllOptionalAttributes, _
                                                    dictWeirAllOptionalAttributes, _
                                                    dictOrificeAllOptionalAttributes, _
                                                    dictCatchmentAllOptionalAttributes, _
                                                    dictPointInflowAllOptionalAttributes)
                'XML DOCUMENT
                Dim xmlDoc As XmlDocument = New XmlDocument
                ' The declaration is created with an empty encoding, and the next line sets it to
                ' the UTF-8 body name, so the header declares utf-8 and XmlDocument.Save writes
                ' the file in that encoding.
                Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
                xmlDec.Encoding = Encoding.UTF8.BodyName
                xmlDoc.AppendChild(xmlDec)
                ' Every Group below is appended to this root in call order, and that order is the
                ' order of the groups in the saved file.
                Dim xml_Mu = xmlDoc.CreateElement("mu")
                xmlDoc.AppendChild(xml_Mu)
                Dim xml_group As XmlElement = Nothing
                'MATERIAL - CONSTANT ROUGHNESS (as (and) MANNING in ms_Material table)
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_material_tables"))
                ' Each section resets the progress display, so the per-row percentages the
                ' builders report restart from zero for every section.
                unEdService.StartProgress()
                ' The Nothing checks guard each builder's result; the builders in this module
                ' always return a Group, even one holding only metadata.
                xml_group = CreateMaterialTableElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'PROFILES
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_profile_tables"))
                unEdService.StartProgress()
                xml_group = CreateProfileTableElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreateProfileDataElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'DATA RELATION
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_data_relation_tables"))
                unEdService.StartProgress()
                xml_group = CreateDataRelationTableElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreateDataRelationDataElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'PATTENRS
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_data_relation_tables"))
                unEdService.StartProgress()
                xml_group = CreatePatternsTableElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreatePatternsDataElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreatePatternProfilesTableElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreatePatternProfilesDataElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreatePatternScheduleElement(xmlDoc)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'DATA TOPO
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_data_topo_tables"))
                unEdService.StartProgress()
                ' Only the topology and geometry builders take boolSelectionOnly; material,
                ' profile, data relation and pattern groups are exported in full either way.
                xml_group = CreateDataTopoTableElement(xmlDoc, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                xml_group = CreateDataTopoDataElement(xmlDoc, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'DOMAIN TABLE
                '-----------------------------------------------------------
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_domain_tables"))
                'Catchment paramaters
                If unEdService.Tables.ContainsKey("msm_HParA") = True Then
                    xml_group = CreateListOfCatchmentParameterElement(xmlDoc)
                    If xml_group IsNot Nothing Then
                        xml_Mu.AppendChild(xml_group)
                    End If
                End If
                'Link regulation
                If unEdService.Tables.ContainsKey("msm_PasReg") = True Then
                    xml_group = CreateListOfLinkRegulationElement(xmlDoc)
                    If xml_group IsNot Nothing Then
                        xml_Mu.AppendChild(xml_group)
                    End If
                End If
                'GEOMETRICALLY BASED NODES
                '-----------------------------------------------------------
                'MANHOLE
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_manhole_table"))
                unEdService.StartProgress()
                ' The node, link, pump, weir, orifice and catchment builders each receive the
                ' optional-attribute map loaded at the start for their feature kind.
                xml_group = CreateNodeTableElement(xmlDoc, dictPointAllOptionalAttributes, _
                                                   boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'GEOMETRICALLY BASED LINKS
                '-----------------------------------------------------------
                'PIPE
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_pipe_table"))
                unEdService.StartProgress()
                xml_group = CreateLinkTableElement(xmlDoc, dictLinkAllOptionalAttributes, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'PUMP
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_pump_table"))
                unEdService.StartProgress()
                xml_group = CreatePumpTableElement(xmlDoc, dictPumpAllOptionalAttributes, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'WEIR
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_weir_table"))
                unEdService.StartProgress()
                xml_group = CreateWeirTableElement(xmlDoc, dictWeirAllOptionalAttributes, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'ORIFICE
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_orifice_table"))
                unEdService.StartProgress()
                xml_group = CreateOrificeTableElement(xmlDoc, dictOrificeAllOptionalAttributes, boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'GEOMETRICALLY BASED CATCHMENTS
                '-----------------------------------------------------------
                'CATCHMENT
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_catchment_table"))
                unEdService.StartProgress()
                xml_group = CreateCatchmentTableElement(xmlDoc, dictCatchmentAllOptionalAttributes, _
                                                        boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                'Catchment - Connection
                xml_group = CreateCatchmentConnectionTableElement(xmlDoc, False)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                'Catchment - Hydrology
                xml_group = CreateCatchmentHydrologyTableElement(xmlDoc, dictCatchmentAllOptionalAttributes, _
                                                                 boolSelectionOnly)
                If xml_group IsNot Nothing Then
                    xml_Mu.AppendChild(xml_group)
                End If
                unEdService.EndProgress()
                'GEOMETRICALLY BASED NODE LOAD (nodes inflow)
                '-----------------------------------------------------------
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_node_inflow_tables"))
                unEdService.StartProgress()
                'define ADD ELEMENTS
                Dim xml_GroupB_Boundary As XmlElement = CreateGroupBBoundaryElement(xmlDoc)
                Dim xml_GroupB_Item As XmlElement = CreateGroupBItemElement(xmlDoc)
                'PointInflow - Allocation relation on profile
                Dim strSelection As String = "ENABLED=True and SUB_TYPE=1 and c_kategorie=1"
                If boolSelectionOnly = True Then
                    strSelection = "ENABLED=True and SUB_TYPE=1 and c_kategorie=1 and SELECTED=True"
                End If
                ' SelectFeatures may return Nothing or an empty list; either case skips the
                ' allocation table and its boundary and item entries.
                Dim listPointInflowLoadAllo As List(Of IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures( _
                                                         strSelection)
                If listPointInflowLoadAllo IsNot Nothing AndAlso listPointInflowLoadAllo.Count > 0 Then
                    'TABLE
                    xml_group = CreatePointInflowToLoadAllocationElement(xmlDoc, dictPointInflowAllOptionalAttributes, _
                                                                         listPointInflowLoadAllo)
                    If xml_group IsNot Nothing Then
                        xml_Mu.AppendChild(xml_group)
                    End If
                    'DATA
                    'INFLOWS
                    Dim listCategoryNoLoadAllo As List(Of Integer) = Nothing
                    Dim listCategoryNameLoadAllo As List(Of String) = Nothing
                    Dim listPatternNameLoadAllo As List(Of String) = Nothing
                    ' Derives three lists from the allocation features: category numbers, category
                    ' names and pattern names. They are passed together to both append helpers,
                    ' which only run when at least one category number exists.
                    GetCategoriesAndPattersListsFromLoadAllocations(listPointInflowLoadAllo, _
                                                                    listCategoryNoLoadAllo, listCategoryNameLoadAllo, _
                                                                    listPatternNameLoadAllo)
                    If listCategoryNoLoadAllo IsNot Nothing AndAlso listCategoryNoLoadAllo.Count > 0 Then
                        AppendGroupBBoundaryElement_LoadAllocation(xmlDoc, xml_GroupB_Boundary, listCategoryNoLoadAllo, _
                                                                   listCategoryNameLoadAllo)
                        AppendGroupBItemElement_LoadAllocation(xmlDoc, xml_GroupB_Item, listCategoryNoLoadAllo, _
                                                               listCategoryNameLoadAllo, listPatternNameLoadAllo)
                    End If
                End If
                'PointInflow - ordinary
                strSelection = "ENABLED=True and SUB_TYPE=2"
                If boolSelectionOnly = True Then
                    strSelection = "ENABLED=True and SUB_TYPE=2 and SELECTED=True"
                End If
                Dim listPointInflow As List(Of IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures(strSelection)
                If listPointInflow IsNot Nothing AndAlso listPointInflow.Count > 0 Then
                    'TABLE
                    'DATA
                    'INFLOWS
                    Call AppendGroupBBoundaryElement_PointInflow(xmlDoc, xml_GroupB_Boundary, listPointInflow)
                    Call AppendGroupBItemElement_PointInflow(xmlDoc, xml_GroupB_Item, listPointInflow)
                End If
                'ADD Boundary and Item element to Mu node - ensures correct order of elements - allocation and ordinary
                xml_Mu.AppendChild(xml_GroupB_Boundary)
                ' The two groups are attached after both inflow branches have filled them, so
                ' allocation entries come before ordinary entries inside each group. Both groups
                ' are appended even when no inflow matched, in which case they carry only what
                ' their create functions put in them.
                xml_Mu.AppendChild(xml_GroupB_Item)
                '-----------------------------------------------------------
                unEdService.EndProgress()
                ' Save is reached only when every step above finished without an unhandled
                ' exception; errors caught inside a builder do not stop the save.
                xmlDoc.Save(strFileName)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:SaveMikeUrbanSimpleXMLFile", ex)
        End Try
    End Sub

#Region ") TABLE element - material"

    ''' <summary>
    ''' Builds the ms_Material group: one R per enabled c_material row with MUID from "nazev",
    ''' Manning and HWCoef derived from column "n", and EQRough copied from "k". A fixed "river" row
    ''' closes the list.
    ''' </summary>
    Private Function CreateMaterialTableElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_Material"))

            ' With this flag True, any Manning value below 1 is inverted, so a stored n of 0.013
            ' is written as 1/0.013 ≈ 76.92, while a stored 80 passes through unchanged; the Else
            ' branch applies the opposite conversion.
            Dim boolContantRoughnessDefaultNotNaturalFlag As Boolean = True

            'ADD metadata entry to Group element
            'Create metadata first
            Dim strArrayMetadata(,) As String =
                {{"OBJECTID", "Long Integer", String.Empty}, {"MUID", "Text(40)", String.Empty},
                 {"Manning", "Double", "Manning"},
                 {"EQRough", "Double", "Meter"},
                 {"HWCoef", "Double", String.Empty}}

            'CALL general METADATA element 
            Dim xml_metadata As XmlElement = CreateMetadataElement(xmlDoc, strArrayMetadata)
            ' Each metadata triple is column name, type and unit; OBJECTID is declared in the
            ' metadata, but no R element sets it.
            xml_group.AppendChild(xml_metadata)

            'ADD Rows element and its childs to Group node
            'Selection
            Dim strSelection As String = "ENABLED=True"
            'Get rows
            Dim rows As DataRow() = unEdService.Table("c_material").DataTable.Select(strSelection)
            ' With no enabled material rows, no Rows element is added and the "river" row is not
            ' written either, because it sits inside this branch.
            If rows.Length > 0 Then
                'Create row element
                Dim xml_rows = xmlDoc.CreateElement("Rows")
                Dim xml_r As XmlElement = Nothing
                Dim douContantRoughness = 0.0
                ' iTotal is the last index, and progress is CInt(100 * l / (iTotal + 1)), reported
                ' only when it changes; with 8 rows, l = 3 gives 37.5, which CInt rounds to 38,
                ' and the loop ends at 88, never reporting 100.
                Dim iTotal As Integer = rows.Length - 1
                Dim iPercentage As Integer = 0
                'Init Progress Dialog
                unEdService.ProgressValue(iPercentage)
                'LOOP
                For l = 0 To iTotal
                    If CInt(100 * l / (iTotal + 1)) <> iPercentage Then
                        iPercentage = CInt(100 * l / (iTotal + 1))
                        unEdService.ProgressValue(iPercentage)
                    End If
                    'Create row element
                    xml_r = xmlDoc.CreateElement("R")

                    'ATTRIBUTES
                    'MUID
                    xml_r.Attributes.Append(CreateAttribute(xmlDoc, "MUID", rows(l)("nazev").ToString))
                    'MANNING
                    '-----------------------------------------
                    'Manning is in [n] 
                    If rows(l)("n").GetType IsNot GetType(DBNull) Then
                        ' Rows whose "n" is DBNull get neither a Manning nor an HWCoef attribute.
                        ' An "n" of 0 divides to positive infinity, because Double division does
                        ' not throw.
                        douContantRoughness = CDbl(rows(l)("n"))
                        If boolContantRoughnessDefaultNotNaturalFlag = True Then
                            If douContantRoughness < 1 Then 'value for Natural
                                douContantRoughness = 1 / douContantRoughness 'value for Forced
                            End If
                        Else
                            If douContantRoughness > 1 Then 'value for Forced
                                douContantRoughness = 1 / douContantRoughness 'value for Natural
                            End If
                        End If
                        xml_r.Attributes.Append(CreateAttribute(xmlDoc, "Manning", GetSQLFormOfNumber(douContantRoughness)))

                        'HWCoef
                        If douContantRoughness < 1 Then
                            douContantRoughness = douContantRoughness * 156
                        Else
                            douContantRoughness = douContantRoughness * 1.56
                        End If
                        xml_r.Attributes.Append(CreateAttribute(xmlDoc, "HWCoef", GetSQLFormOfNumber(douContantRoughness)))
                    End If

                    'EQRough
                    '-----------------------------------------
                    If rows(l)("k").GetType IsNot GetType(DBNull) Then
                        ' EQRough is written only when "k" is not DBNull and does not depend on
                        ' whether "n" was present; the raw cell object goes straight to
                        ' GetSQLFormOfNumber.
                        xml_r.Attributes.Append(CreateAttribute(xmlDoc, "EQRough", GetSQLFormOfNumber(rows(l)("k"))))
                    End If

                    'ADD ROW TO PARENT
                    '-----------------------------------------
                    xml_rows.AppendChild(xml_r)
                Next

                'NON-EXACT MATCHING row
                '-----------------------------------------
                'Create row element
                xml_r = xmlDoc.CreateElement("R")
                'ATTRIBUTES
                'MUID
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "MUID", "river"))
                'MANNING
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "Manning", "30"))
                'ADD ROW TO PARENT
                xml_rows.AppendChild(xml_r)


                xml_group.AppendChild(xml_rows)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateMaterialTableElement", ex)
        End Try

        ' The Group is returned even after a caught exception, so the caller may receive it with
        ' metadata only or with a partly filled Rows element.
        Return xml_group
    End Function

#End Region

#Region ") TABLE element - profile"

    ''' <summary>
    ''' Create TABLE (Group - ms_CRS) element - profile, add attributes to Group node and create Rows element
    ''' <para>Rows element also contains data from sewer profile and river cross-section.</para>
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateProfileTableElement(ByVal xmlDoc As XmlDocument) As XmlElement
        ' Builds the ms_CRS group from two sources in order: enabled sewer profiles first, then
        ' enabled river cross-sections. Rows is attached only if either source produced at least
        ' one R element.
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")
        Try
            'ADD attribute to Group node
            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_CRS"))
            'ADD metadata entry to Group element
            'Create metadata first
            Dim strArrayMetadata(,) As String =
                {{"OBJECTID", "Long Integer", String.Empty}, {"MUID", "Text(40)", String.Empty},
                 {"TypeNo", "Short Integer", String.Empty}, {"Description", "Text(255)", String.Empty}}
            'CALL general METADATA element 
            Dim xml_metadata As XmlElement = CreateMetadataElement(xmlDoc, strArrayMetadata)
            xml_group.AppendChild(xml_metadata)

            'ADD Rows element and its childs to Group node
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")

            'PROFILE R element
            Dim xml_r As XmlElement = Nothing

            'Sewer profile
            'Selection
            Dim iTotal As Integer = 0
            Dim iPercentage As Integer = 0
            ' Each enabled profile row goes through CreateProfileTableElement_FromSewerProfile,
            ' which returns Nothing when the row's shape cannot be resolved; those rows are
            ' skipped.
            Dim rows As DataRow() = unEdService.Table("c_profil_nazev").DataTable.Select("ENABLED=True")
            If rows.Length > 0 Then
                iTotal = rows.Length - 1
                iPercentage = 0
                'Init Progress Dialog
                unEdService.ProgressValue(iPercentage)
                'LOOP
                For l = 0 To iTotal
                    ' Same progress formula as the material loop: the percentage is reported only
                    ' when its rounded value changes.
                    If CInt(100 * l / (iTotal + 1)) <> iPercentage Then
                        iPercentage = CInt(100 * l / (iTotal + 1))
                        unEdService.ProgressValue(iPercentage)
                    End If
                    xml_r = CreateProfileTableElement_FromSewerProfile(xmlDoc, rows(l))
                    If xml_r IsNot Nothing Then
                        'ADD ROW TO PARENT
                        xml_rows.AppendChild(xml_r)
                    End If
                Next
            End If

            'River cross-sections
            'Selection
            Dim listCrossSections As List(Of IFeature) = unEdService.Table("r_cross_section").SelectFeatures("ENABLED=True")
            If listCrossSections IsNot Nothing AndAlso listCrossSections.Count > 0 Then
                ' The module-level MUSimpleXML_CrossSectionType is forced to 4 unless it is
                ' already 4 or 7. The change persists after this call and is only made when at
                ' least one enabled cross-section exists.
                If MUSimpleXML_CrossSectionType <> 4 AndAlso MUSimpleXML_CrossSectionType <> 7 _
                Then
                    MUSimpleXML_CrossSectionType = 4
                End If

                ' Progress restarts at zero for the cross-section pass, so the display runs twice
                ' within this one section.
                iTotal = listCrossSections.Count - 1
                iPercentage = 0
                'Init Progress Dialog
                unEdService.ProgressValue(iPercentage)
                'LOOP
                For l = 0 To iTotal
                    If CInt(100 * l / (iTotal + 1)) <> iPercentage Then
                        iPercentage = CInt(100 * l / (iTotal + 1))
                        unEdService.ProgressValue(iPercentage)
                    End If
                    ' Cross-sections with no vertices or an empty X array yield Nothing and add no
                    ' row.
                    xml_r = CreateProfileTableElement_FromRiverCrossSections(xmlDoc, listCrossSections(l))
                    If xml_r IsNot Nothing Then
                        'ADD ROW TO PARENT
                        xml_rows.AppendChild(xml_r)
                    End If
                Next
            End If

            'ADD Rows TO PARENT (Group)
            If xml_rows.HasChildNodes = True Then
                xml_group.AppendChild(xml_rows)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateProfileTableElement", ex)
        End Try


        Return xml_group
    End Function

    ''' <summary>
    ''' GetProfileShape decides whether the row gets an R element at all; only the shape type is
    ''' used here, while the two coordinate arrays it fills are used by the data builder.
    ''' </summary>
    Private Function CreateProfileTableElement_FromSewerProfile(ByVal xmlDoc As XmlDocument, _
                                                                ByVal row As DataRow) As XmlElement
        Dim xml_r As XmlElement = Nothing
        Dim douShapeType As Integer = -1
        Dim douArray_x() As Double = Nothing
        Dim douArray_width_height() As Double = Nothing

        If GetProfileShape(row, douShapeType, douArray_x, douArray_width_height) = True Then
            'CREATE "R" element to Rows
            xml_r = xmlDoc.CreateElement("R")

            'ATTRIBUTES
            'MUID
            xml_r.Attributes.Append(CreateAttribute(xmlDoc, "MUID", row("nazev").ToString))
            'TYPENO
            If douShapeType <> -1 Then  'WORKAROUND for unsupported shapes
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", douShapeType.ToString))
            End If
            'DESCRIPTION
            If row("popis").GetType IsNot GetType(DBNull) Then
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "Description", row("popis").ToString))
            End If
        End If

        Return xml_r
    End Function

    ''' <summary>
    ''' Returns an R element only when the feature has at least one vertex and
    ''' FillCrossSectionSpecification fills a non-empty X array. The heights, variable indexes and
    ''' initial depth it also fills are not used here.
    ''' </summary>
    Private Function CreateProfileTableElement_FromRiverCrossSections(ByVal xmlDoc As XmlDocument, _
                                                                      ByVal cross_section As IFeature) _
                                                                      As XmlElement
        Dim xml_r As XmlElement = Nothing
        If cross_section.GraphicObject.Vertexes.Count > 0 Then
            'GET cross-sections data
            Dim array_x() As Single = Nothing
            Dim array_height() As Single = Nothing
            Dim variableIndexX As Integer = -1
            Dim variableIndexZ As Integer = -1
            Dim initialWaterDepth As Integer = -1
            FillCrossSectionSpecification(cross_section, array_x, array_height, _
                                          variableIndexX, variableIndexZ, initialWaterDepth)

            If array_x IsNot Nothing AndAlso array_x.Count > 0 Then
                'CREATE "R" element to Rows
                xml_r = xmlDoc.CreateElement("R")

                'ATTRIBUTES
                'MUID
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "MUID", _
                                                        cross_section.sellaTiaID))
                'TYPENO
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", _
                                                        MUSimpleXML_CrossSectionType.ToString))
                'DESCRIPTION
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "Description", _
                                                        cross_section.DataRow.Item("description").ToString))
            End If
        End If

        Return xml_r
    End Function

#End Region

#Region ") TABLE element - data_relation"
#End Region

#Region ") DATA element - profile"

    ''' <summary>
    ''' Builds the ms_CRSD group of per-point profile data from the same two sources as ms_CRS and
    ''' in the same order. Each source helper appends its R elements directly into the shared Rows
    ''' element instead of returning them.
    ''' </summary>
    Private Function CreateProfileDataElement(ByVal xmlDoc As XmlDocument) As XmlElement
        Dim xml_group As XmlElement = xmlDoc.CreateElement("Group")

        Try

            xml_group.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_CRSD"))

            'ADD metadata entry to Group element
            'Create metadata first
            Dim strArrayMetadata(,) As String = _
                {{"OBJECTID", "Long Integer", String.Empty}, {"CrsID", "Text(100)", String.Empty}, _
                 {"Sqn", "Long Integer", String.Empty}, _
                 {"HX", "Double", "Meter"}, {"WZ", "Double", "Meter"}, _
                 {"A", "Double", "SquareMeter"}, {"R", "Double", "Meter"}, _
                 {"RelRes", "Double", String.Empty}, {"Marks", "Text(40)", String.Empty}, _
                 {"MarksValue", "Short Integer", String.Empty}}
            'CALL general METADATA element 
            Dim xml_metadata As XmlElement = CreateMetadataElement(xmlDoc, strArrayMetadata)
            xml_group.AppendChild(xml_metadata)

            'ADD Rows element and its childs to Group node
            Dim xml_rows As XmlElement = xmlDoc.CreateElement("Rows")

            Dim iTotal As Integer = 0
            Dim iPercentage As Integer = 0
            'FROM Sewer profile
            Dim rows As DataRow() = unEdService.Table("c_profil_nazev").DataTable.Select("ENABLED=True")
            If rows.Length > 0 Then
                iTotal = rows.Length - 1
                iPercentage = 0
                'Init Progress Dialog
                unEdService.ProgressValue(iPercentage)
                'LOOP
                For l = 0 To iTotal
                    If CInt(100 * l / (iTotal + 1)) <> iPercentage Then
                        iPercentage = CInt(100 * l / (iTotal + 1))
                        unEdService.ProgressValue(iPercentage)
                    End If
                    'CALL CreateProfileDataElement_FromSewerProfile
                    CreateProfileDataElement_FromSewerProfile(xmlDoc, rows(l), xml_rows)
                Next
            End If

            'FROM River cross-sections
            Dim listCrossSections As List(Of IFeature) = unEdService.Table("r_cross_section").SelectFeatures("ENABLED=True")
            If listCrossSections IsNot Nothing AndAlso listCrossSections.Count > 0 Then
                iTotal = listCrossSections.Count - 1
                iPercentage = 0
                'Init Progress Dialog
                unEdService.ProgressValue(iPercentage)
                'LOOP
                For l = 0 To iTotal
                    If CInt(100 * l / (iTotal + 1)) <> iPercentage Then
                        iPercentage = CInt(100 * l / (iTotal + 1))
                        unEdService.ProgressValue(iPercentage)
                    End If
                    'CALL CreateProfileDataElement_FromRiverCrossSections
                    CreateProfileDataElement_FromRiverCrossSections(xmlDoc, listCrossSections.Item(l), xml_rows)
                Next
            End If

            ' Rows is attached only when at least one point row was added from either source.
            If xml_rows.HasChildNodes = True Then
                xml_group.AppendChild(xml_rows)
            End If

        Catch ex As Exception
            ' An exception from any helper ends both loops at that point; rows appended so far
            ' stay in Rows, but Rows is then not attached because the attach step is skipped.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateProfileDataElement", ex)
        End Try

        Return xml_group
    End Function

    ''' <summary>
    ''' Writes one R element per entry of douArray_x, with Sqn counting from 1. Shape 1 maps X to WZ
    ''' and the second array to HX, and shape 3 maps them the other way round. For shape 3 with X
    ''' values {0, 0.5, 1} this gives three rows with Sqn 1 to 3 and HX 0, 0.5 and 1.
    ''' </summary>
    Private Sub CreateProfileDataElement_FromSewerProfile(ByVal xmlDoc As XmlDocument, ByVal row As DataRow, _
                                                          ByRef xml_rows As XmlElement)
        Dim douShapeType As Integer = -1
        Dim douArray_x() As Double = Nothing
        Dim douArray_width_height() As Double = Nothing

        If GetProfileShape(row, douShapeType, douArray_x, douArray_width_height) = True Then
            'DEFINE "R" ROW element
            Dim xml_r As XmlElement = Nothing

            ' douArray_width_height must have at least as many entries as douArray_x; a shorter
            ' array throws here, and the exception is caught by CreateProfileDataElement.
            For l = 0 To douArray_x.Length - 1
                'CREATE "R" element to Rows
                xml_r = xmlDoc.CreateElement("R")

                'ATTRIBUTES
                'CrsID
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", row("nazev").ToString))
                'Sqn
                xml_r.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", CStr(l + 1)))
                ' Shapes other than 1 and 3 still produce R elements, but with only CrsID and Sqn
                ' set.
                If douShapeType = 1 Then
                    'WZ
                    xml_r.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(douArray_x(l))))
                    'HX
                    xml_r.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(douArray_width_height(l))))
                ElseIf douShapeType = 3 Then
                    'HX
                    xml_r.Attributes.Append(CreateAttribute(xmlDoc, "HX", GetSQLFormOfNumber(douArray_x(l))))
                    'WZ
                    xml_r.Attributes.Append(CreateAttribute(xmlDoc, "WZ", GetSQLFormOfNumber(douArray_width_height(l))))
                End If

                'ADD TO PARENT
                xml_rows.AppendChild(xml_r)
            Next
        End If
    End Sub

#End Region

#Region "3) DATA element - data_relation"
#End Region
End Module
