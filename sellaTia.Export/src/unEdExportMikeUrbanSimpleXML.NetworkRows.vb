Imports System.Xml
Imports sellaTia.TypeLib

''' <summary>
''' The node rows, links, catchments, catchment connections and hydrology, the boundary group and
''' the load allocations of the MIKE URBAN Simple XML export. They are written like the pump,
''' weir and orifice groups: enabled (and, when asked, selected) features, a row only for a
''' feature with a WKB geometry, the same null, NetTypeNo and optional-attribute rules.
''' </summary>
Partial Friend Module unEdExportMikeUrbanSimpleXML

#Region "Node rows"

    ''' <summary>
    ''' One msm_Node row from a k_uzel node, mapped as the MIKE URBAN database export maps it:
    ''' SubType below 200 gives TypeNo 1, 200 to 299 TypeNo 2 (a basin whose geometry is the c_data
    ''' table named after the node) and anything else TypeNo 3. Nothing when the node has no
    ''' geometry.
    ''' </summary>
    Private Function CreateNodeTableElement_FromSewerNode(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                                          ByVal strFieldDefs(,) As String, ByVal uzel As IFeature) As XmlElement
        ' A node without a WKB geometry yields Nothing here, so the caller gets no row and the
        ' node is left out of msm_Node entirely.
        Dim xmlRowEl As XmlElement = CreateFeatureRowElement(xmlDoc, uzel)
        If xmlRowEl IsNot Nothing Then
            ' SubType bands, for example: 150 (or any negative value) gives TypeNo 1, 250 gives
            ' TypeNo 2, and 300 or more gives TypeNo 3.
            If uzel.SubType < 200 Then
                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))
            ElseIf uzel.SubType < 300 Then
                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "2"))
                ' GeometryID repeats the node's own ID, the same value already written as MUID, so
                ' the basin geometry is looked up under that name.
                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "GeometryID", uzel.sellaTiaID))
            Else
                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "3"))
            End If
            ' dno and teren must exist as columns, or DataRow.Item throws. This method has no
            ' handler, so the exception reaches the caller; a null value just leaves the attribute
            ' out.
            AppendValueAttribute(xmlDoc, xmlRowEl, "InvertLevel", uzel.DataRow.Item("dno"))
            AppendValueAttribute(xmlDoc, xmlRowEl, "GroundLevel", uzel.DataRow.Item("teren"))
            ' Diameter is written for every node type, even when the value is null or zero,
            ' because it bypasses AppendValueAttribute and its null check.
            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Diameter", GetSQLFormOfNumber(GetNodeDiameterWidth(uzel))))
            ' This must come after the type-specific attributes: Append replaces an attribute of
            ' the same name, so an optional column listed in strFieldDefs overrides anything
            ' written above.
            AppendCommonAttributes(xmlDoc, xmlRowEl, uzel, sOptionalAttributes, strFieldDefs)
        End If
        Return xmlRowEl
    End Function

    ''' <summary>
    ''' One msm_Node row from a river junction: a basin (TypeNo 2) whose geometry is the ms_Tab
    ''' table written under the junction's ID by CreateDataRelationTableElement_FromRiverJunctions.
    ''' </summary>
    Private Function CreateNodeTableElement_FromRiverJunctions(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                                               ByVal strFieldDefs(,) As String, ByVal junction As IFeature) As XmlElement
        Dim xmlRowEl As XmlElement = CreateFeatureRowElement(xmlDoc, junction)
        If xmlRowEl IsNot Nothing Then
            ' A junction is always written as a basin, with no SubType check.
            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "2"))
            ' The GeometryID must match the ID that
            ' CreateDataRelationTableElement_FromRiverJunctions writes, or the basin loses its
            ' geometry table.
            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "GeometryID", junction.sellaTiaID))
            AppendValueAttribute(xmlDoc, xmlRowEl, "InvertLevel", junction.DataRow.Item("dno"))
            AppendValueAttribute(xmlDoc, xmlRowEl, "GroundLevel", junction.DataRow.Item("teren"))
            ' Only the optional attributes are added here, not AppendCommonAttributes. Junction
            ' tables therefore need no c_system_odvodneni or poznamka column, and their rows get
            ' no NetTypeNo.
            AppendOptionalAttributes(xmlDoc, xmlRowEl, junction, sOptionalAttributes, strFieldDefs)
        End If
        Return xmlRowEl
    End Function

#End Region

#Region "Links"

    ''' <summary>
    ''' Builds msm_Link from k_usek. c_profil_typ -1 and 1 give TypeNo 1 (Diameter = vyska), 0
    ''' TypeNo 2 with CrsID, 2 TypeNo 5, 3 TypeNo 4 (Diameter = sirka) and 4 TypeNo 3 with Width
    ''' and Height; Slope_C is sklon divided by 10.
    ''' </summary>
    Private Function CreateLinkTableElement(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                            Optional boolSelectionOnly As Boolean = False) As XmlElement
        ' Each row holds a column name, a type and a unit. The Rows written below may only use
        ' these names, and optional attributes are filtered against this list.
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"SHAPE", "Blob", "Meter"},
                                         {"MUID", "Text(40)", ""},
                                         {"FROMNODE", "Text(40)", ""},
                                         {"TONODE", "Text(40)", ""},
                                         {"TypeNo", "Short Integer", ""},
                                         {"Diameter", "Double", "Meter"},
                                         {"Width", "Double", "Meter"},
                                         {"Height", "Double", "Meter"},
                                         {"CrsID", "Text(40)", ""},
                                         {"MaterialID", "Text(40)", ""},
                                         {"UpLevel", "Double", "Meter"},
                                         {"DwLevel", "Double", "Meter"},
                                         {"Length", "Double", "Meter"},
                                         {"Slope_C", "Double", "PerCent"},
                                         {"AssetName", "Text(40)", ""},
                                         {"DataSource", "Text(40)", ""},
                                         {"Description", "Text(255)", ""},
                                         {"NetTypeNo", "Short Integer", ""},
                                         {"Element_S", "Short Integer", ""},
                                         {"UpLevel_S", "Short Integer", ""},
                                         {"DwLevel_S", "Short Integer", ""},
                                         {"Diameter_S", "Short Integer", ""},
                                         {"Material_S", "Short Integer", ""}}
        ' The group and its metadata exist before the Try, so even on failure or with no links the
        ' caller still gets a valid, empty msm_Link group.
        Dim xmlGroupEl As XmlElement = CreateGroupElement(xmlDoc, "msm_Link", strFieldDefs, "esriGeometryPolyline")
        Try
            ' Passing boolSelectionOnly narrows the filter from enabled features to features that
            ' are both enabled and selected. All groups in this file use the same two filter
            ' strings.
            Dim lstUseky As List(Of IFeature) = unEdService.Table("k_usek").SelectFeatures(If(boolSelectionOnly, "ENABLED=True and SELECTED=True", "ENABLED=True"))
            Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
            For i As Integer = 0 To lstUseky.Count - 1
                ' The progress value is computed before the item is processed, so it runs from 0
                ' up to just below 100. With 4 links it reports 0, 25, 50 and 75.
                unEdService.ProgressValue(CInt(100 * i / lstUseky.Count))
                Dim usek As IFeature = lstUseky(i)
                ' A link with no WKB geometry is skipped. Its data is not read at all, and it
                ' leaves no gap in the Rows.
                Dim xmlRowEl As XmlElement = CreateFeatureRowElement(xmlDoc, usek)
                If xmlRowEl IsNot Nothing Then
                    ' An end node is written only when the connection exists and has a non-empty
                    ' FeatureID. A dangling end simply has no FROMNODE or TONODE attribute.
                    If usek.FromConnection IsNot Nothing AndAlso usek.FromConnection.FeatureID.Length > 0 Then xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "FROMNODE", usek.FromConnection.FeatureID))
                    If usek.ToConnection IsNot Nothing AndAlso usek.ToConnection.FeatureID.Length > 0 Then xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TONODE", usek.ToConnection.FeatureID))
                    ' A null profile type writes neither TypeNo nor any cross-section size. Only
                    ' the remaining attributes are set.
                    If usek.DataRow.Item("c_profil_typ").GetType IsNot GetType(DBNull) Then
                        ' CInt rounds a fractional value to the nearest integer. Any value outside
                        ' -1 to 4 matches no Case, so the link gets no TypeNo or cross-section
                        ' size.
                        Select Case CInt(usek.DataRow.Item("c_profil_typ"))
                            Case -1, 1 ' Kruhový profil
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))
                                AppendValueAttribute(xmlDoc, xmlRowEl, "Diameter", usek.DataRow.Item("vyska"))
                            Case 0 ' Nestandardní profil
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "2"))
                                ' The non-standard profile is referenced by its name in
                                ' c_profil_nazev rather than by dimensions. It therefore needs a
                                ' cross-section defined elsewhere under that same ID.
                                AppendValueAttribute(xmlDoc, xmlRowEl, "CrsID", usek.DataRow.Item("c_profil_nazev"))
                            Case 2 ' Kruhový lichoběžný profil
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "5"))
                                AppendValueAttribute(xmlDoc, xmlRowEl, "Diameter", usek.DataRow.Item("vyska"))
                            Case 3 ' Kruhový obdelníkový profil
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "4"))
                                ' TypeNo 4 takes its Diameter from sirka, not vyska as in cases
                                ' -1, 1 and 2.
                                AppendValueAttribute(xmlDoc, xmlRowEl, "Diameter", usek.DataRow.Item("sirka"))
                            Case 4 ' Obdelníkový profil
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "3"))
                                AppendValueAttribute(xmlDoc, xmlRowEl, "Width", usek.DataRow.Item("sirka"))
                                AppendValueAttribute(xmlDoc, xmlRowEl, "Height", usek.DataRow.Item("vyska"))
                        End Select
                    End If
                    ' AppendValueAttribute skips null values. Strings are trimmed and numbers go
                    ' through GetSQLFormOfNumber, so MaterialID keeps whatever form c_material
                    ' holds.
                    AppendValueAttribute(xmlDoc, xmlRowEl, "MaterialID", usek.DataRow.Item("c_material"))
                    AppendValueAttribute(xmlDoc, xmlRowEl, "UpLevel", usek.DataRow.Item("vtok"))
                    AppendValueAttribute(xmlDoc, xmlRowEl, "DwLevel", usek.DataRow.Item("vytok"))
                    AppendValueAttribute(xmlDoc, xmlRowEl, "Length", usek.DataRow.Item("delka"))
                    If usek.DataRow.Item("sklon").GetType IsNot GetType(DBNull) Then
                        ' For example, a sklon of 25 is written as Slope_C 2.5. A null sklon
                        ' writes no Slope_C at all.
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Slope_C", GetSQLFormOfNumber(CDbl(usek.DataRow.Item("sklon")) / 10)))
                    End If
                    ' AppendCommonAttributes reads c_system_odvodneni and poznamka, so k_usek must
                    ' have both columns. If either is missing, the whole loop falls into the
                    ' Catch.
                    AppendCommonAttributes(xmlDoc, xmlRowEl, usek, sOptionalAttributes, strFieldDefs)
                    xmlRowsEl.AppendChild(xmlRowEl)
                End If
            Next
            ' Rows is attached only at the end and only when non-empty. An exception part-way
            ' through therefore drops every link row, not just the failing one.
            If xmlRowsEl.HasChildNodes Then xmlGroupEl.AppendChild(xmlRowsEl)
        Catch ex As Exception
            ' The error is logged and the group is still returned, so one failing table does not
            ' stop the rest of the export.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateLinkTableElement", ex, "")
        End Try
        Return xmlGroupEl
    End Function

#End Region

#Region "Catchments"

    ''' <summary>
    ''' Builds ms_Catchment from povodi: Area from plocha, and Persons with PEsNo 1 when obyvatel is
    ''' set (PEsNo 0 otherwise).
    ''' </summary>
    Private Function CreateCatchmentTableElement(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                                 Optional boolSelectionOnly As Boolean = False) As XmlElement
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"SHAPE", "Blob", "Meter"},
                                         {"MUID", "Text(40)", ""},
                                         {"Area", "Double", "Hectare"},
                                         {"Persons", "Double", ""},
                                         {"PEsNo", "Short Integer", ""},
                                         {"AssetName", "Text(40)", ""},
                                         {"DataSource", "Text(40)", ""},
                                         {"Description", "Text(255)", ""},
                                         {"NetTypeNo", "Short Integer", ""},
                                         {"Element_S", "Short Integer", ""},
                                         {"Area_S", "Short Integer", ""}}
        Dim xmlGroupEl As XmlElement = CreateGroupElement(xmlDoc, "ms_Catchment", strFieldDefs, "esriGeometryPolygon")
        Try
            ' This selection is repeated independently by the connection and hydrology builders.
            ' All three see the same catchments only if nothing changes between the calls.
            Dim lstPovodi As List(Of IFeature) = unEdService.Table("povodi").SelectFeatures(If(boolSelectionOnly, "ENABLED=True and SELECTED=True", "ENABLED=True"))
            Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
            For i As Integer = 0 To lstPovodi.Count - 1
                unEdService.ProgressValue(CInt(100 * i / lstPovodi.Count))
                Dim xmlRowEl As XmlElement = CreateFeatureRowElement(xmlDoc, lstPovodi(i))
                If xmlRowEl IsNot Nothing Then
                    ' Area is copied as stored in plocha. No unit conversion happens here,
                    ' although the metadata declares Hectare.
                    AppendValueAttribute(xmlDoc, xmlRowEl, "Area", lstPovodi(i).DataRow.Item("plocha"))
                    AppendValueAttribute(xmlDoc, xmlRowEl, "Persons", lstPovodi(i).DataRow.Item("obyvatel"))
                    ' PEsNo only records whether obyvatel is non-null. For example, a zero
                    ' population still gives PEsNo 1, while null gives PEsNo 0 and no Persons
                    ' attribute.
                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "PEsNo", If(lstPovodi(i).DataRow.Item("obyvatel").GetType IsNot GetType(DBNull), "1", "0")))
                    ' Optional attributes are limited to the twelve names in strFieldDefs above.
                    ' Any other dictionary key is ignored for this group.
                    AppendCommonAttributes(xmlDoc, xmlRowEl, lstPovodi(i), sOptionalAttributes, strFieldDefs)
                    xmlRowsEl.AppendChild(xmlRowEl)
                End If
            Next
            If xmlRowsEl.HasChildNodes Then xmlGroupEl.AppendChild(xmlRowsEl)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateCatchmentTableElement", ex, "")
        End Try
        Return xmlGroupEl
    End Function

    ''' <summary>
    ''' Builds msm_CatchCon: one row per catchment connected to a node, the whole catchment
    ''' (Fraction 1) draining into it.
    ''' </summary>
    Private Function CreateCatchmentConnectionTableElement(ByVal xmlDoc As XmlDocument, Optional boolSelectionOnly As Boolean = False) As XmlElement
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"MUID", "Text(40)", ""},
                                         {"CatchID", "Text(40)", ""},
                                         {"NodeID", "Text(40)", ""},
                                         {"TypeNo", "Short Integer", ""},
                                         {"Fraction", "Double", "OnePerOne"}}
        ' No geometry type is passed, so this group's metadata gets no GeometryType property.
        Dim xmlGroupEl As XmlElement = CreateGroupElement(xmlDoc, "msm_CatchCon", strFieldDefs)
        Try
            Dim lstPovodi As List(Of IFeature) = unEdService.Table("povodi").SelectFeatures(If(boolSelectionOnly, "ENABLED=True and SELECTED=True", "ENABLED=True"))
            Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
            For Each povodi As IFeature In lstPovodi
                ' Geometry is not checked here. A catchment with no WKB, skipped in ms_Catchment,
                ' can still get a connection row if it has a ToConnection.
                If povodi.ToConnection IsNot Nothing AndAlso povodi.ToConnection.FeatureID.Length > 0 Then
                    ' The ID counts rows already written, so it stays gapless. With three
                    ' catchments where the second is unconnected, the rows get IDs 1 and 2.
                    Dim intID As String = (xmlRowsEl.ChildNodes.Count + 1).ToString
                    ' MUID reuses the numeric OBJECTID. CatchID is the catchment's own ID, the
                    ' same value written as MUID in ms_Catchment.
                    xmlRowsEl.AppendChild(CreateElement(xmlDoc, "R", "OBJECTID", intID, "MUID", intID, "CatchID", povodi.sellaTiaID,
                                                        "NodeID", povodi.ToConnection.FeatureID, "TypeNo", "1", "Fraction", "1"))
                End If
            Next
            If xmlRowsEl.HasChildNodes Then xmlGroupEl.AppendChild(xmlRowsEl)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateCatchmentConnectionTableElement", ex, "")
        End Try
        Return xmlGroupEl
    End Function

    ''' <summary>
    ''' Builds msm_HModA, the time-area runoff of each catchment: ImpArea is 100 times kf, ParAID
    ''' comes from a ParAID column of povodi, or is "-DEFAULT-".
    ''' </summary>
    Private Function CreateCatchmentHydrologyTableElement(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                                          Optional boolSelectionOnly As Boolean = False) As XmlElement
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"CatchID", "Text(40)", ""},
                                         {"ImpArea", "Double", "PerCent"},
                                         {"ParAID", "Text(40)", ""},
                                         {"LocalNo", "Short Integer", ""},
                                         {"RedFactor", "Double", "OnePerOne"},
                                         {"InitLoss", "Double", "Meter"},
                                         {"ConcTime", "Long Integer", "Minute"}}
        Dim xmlGroupEl As XmlElement = CreateGroupElement(xmlDoc, "msm_HModA", strFieldDefs)
        Try
            ' Unlike the other catchment groups, no progress is reported in this loop.
            Dim lstPovodi As List(Of IFeature) = unEdService.Table("povodi").SelectFeatures(If(boolSelectionOnly, "ENABLED=True and SELECTED=True", "ENABLED=True"))
            Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
            For i As Integer = 0 To lstPovodi.Count - 1
                ' OBJECTID follows the list position, and every selected catchment gets a row
                ' whatever its geometry or connection. For example, the third catchment gets 3.
                Dim xmlRowEl As XmlElement = CreateElement(xmlDoc, "R", "OBJECTID", (i + 1).ToString, "CatchID", lstPovodi(i).sellaTiaID)
                If lstPovodi(i).DataRow.Item("kf").GetType IsNot GetType(DBNull) Then
                    ' kf is scaled to a percentage, so 0.35 becomes 35. A null kf leaves ImpArea
                    ' out.
                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "ImpArea", GetSQLFormOfNumber(100 * CDbl(lstPovodi(i).DataRow.Item("kf")))))
                End If
                Dim ParAID As String = "-DEFAULT-"
                ' The Contains check must come first. DataRow.Item with a missing column name
                ' throws, and AndAlso stops the second test from running.
                If lstPovodi(i).Parent.DataTable.Columns.Contains("ParAID") AndAlso lstPovodi(i).DataRow.Item("ParAID").GetType IsNot GetType(DBNull) Then
                    ' The column value is written as ToString without trimming, unlike values
                    ' passed through AppendValueAttribute.
                    ParAID = lstPovodi(i).DataRow.Item("ParAID").ToString
                End If
                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "ParAID", ParAID))
                ' Only LocalNo, RedFactor, InitLoss and ConcTime among the defined fields are not
                ' written above, so optional columns with those names can fill them. A key such as
                ' ParAID or ImpArea would instead replace the value set here.
                AppendOptionalAttributes(xmlDoc, xmlRowEl, lstPovodi(i), sOptionalAttributes, strFieldDefs)
                xmlRowsEl.AppendChild(xmlRowEl)
            Next
            If xmlRowsEl.HasChildNodes Then xmlGroupEl.AppendChild(xmlRowsEl)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateCatchmentHydrologyTableElement", ex, "")
        End Try
        Return xmlGroupEl
    End Function

#End Region

#Region "Node loads"

    ''' <summary>
    ''' Builds the msm_BBoundary group holding only the column metadata; the
    ''' AppendGroupBBoundaryElement_* methods add its rows, and every attribute name they write is
    ''' listed here.
    ''' </summary>
    Private Function CreateGroupBBoundaryElement(ByVal xmlDoc As XmlDocument) As XmlElement
        ' These definitions only produce metadata. No rows are added here, so any attribute name
        ' written by the row builders must appear in this list.
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"MUID", "Text(40)", ""},
                                         {"NodeID", "Text(40)", ""},
                                         {"ApplyBoundaryNo", "Short Integer", ""},
                                         {"GroupNo", "Short Integer", ""},
                                         {"TypeNo", "Short Integer", ""},
                                         {"ConnectionTypeNo", "Short Integer", ""},
                                         {"SourceLocationNo", "Short Integer", ""},
                                         {"IndividualConnectionNo", "Short Integer", ""},
                                         {"NodeLoadTypeNo", "Short Integer", ""},
                                         {"CatchLoadNo", "Short Integer", ""},
                                         {"OpenBoundaryNo", "Short Integer", ""},
                                         {"DistributeNo", "Short Integer", ""},
                                         {"Kmix", "Double", ""},
                                         {"LoadCategoryNo", "Short Integer", ""},
                                         {"GridTypeNo", "Short Integer", ""}}
        ' There is no Try and no table read here, so this call only fails if the metadata or group
        ' construction itself throws.
        Return CreateGroupElement(xmlDoc, "msm_BBoundary", strFieldDefs)
    End Function

    ''' <summary>
    ''' Builds ms_LALoadAlloc from the given point inflows: WaterLoad from q_konst, MOUSENodeID from
    ''' a valid connection, LoadCategoryNo where the table has it.
    ''' </summary>
    Private Function CreatePointInflowToLoadAllocationElement(ByVal xmlDoc As XmlDocument, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                                              ByVal ListOfFeatures As List(Of IFeature)) As XmlElement
        ' The features come from the caller, so no ENABLED or SELECTED filter is applied here and
        ' no progress is reported.
        Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                         {"SHAPE", "Blob", "Meter"},
                                         {"MUID", "Text(40)", ""},
                                         {"WaterLoad", "Double", "CubicMeterPerSecond"},
                                         {"MOUSENodeID", "Text(40)", ""},
                                         {"LoadCategoryNo", "Short Integer", ""},
                                         {"Description", "Text(255)", ""}}
        Dim xmlGroupEl As XmlElement = CreateGroupElement(xmlDoc, "ms_LALoadAlloc", strFieldDefs, "esriGeometryPoint")
        Try
            Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
            For Each uzlovy_vtok As IFeature In ListOfFeatures
                Dim xmlRowEl As XmlElement = CreateFeatureRowElement(xmlDoc, uzlovy_vtok)
                If xmlRowEl IsNot Nothing Then
                    AppendValueAttribute(xmlDoc, xmlRowEl, "WaterLoad", uzlovy_vtok.DataRow.Item("q_konst"))
                    ' Here the connection is tested with IsValid, not with a non-empty FeatureID
                    ' as for links and catchment connections.
                    If uzlovy_vtok.ToConnection IsNot Nothing AndAlso uzlovy_vtok.ToConnection.IsValid Then
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MOUSENodeID", uzlovy_vtok.ToConnection.FeatureID))
                    End If
                    ' LoadCategoryNo is optional on the table, but q_konst and poznamka are read
                    ' unconditionally. A missing column sends the whole group into the Catch.
                    If uzlovy_vtok.Parent.DataTable.Columns.Contains("LoadCategoryNo") Then AppendValueAttribute(xmlDoc, xmlRowEl, "LoadCategoryNo", uzlovy_vtok.DataRow.Item("LoadCategoryNo"))
                    ' The Description written here can be replaced by an optional Description
                    ' column, because the optional attributes are appended afterwards.
                    AppendValueAttribute(xmlDoc, xmlRowEl, "Description", uzlovy_vtok.DataRow.Item("poznamka"))
                    AppendOptionalAttributes(xmlDoc, xmlRowEl, uzlovy_vtok, sOptionalAttributes, strFieldDefs)
                    xmlRowsEl.AppendChild(xmlRowEl)
                End If
            Next
            If xmlRowsEl.HasChildNodes Then xmlGroupEl.AppendChild(xmlRowsEl)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePointInflowToLoadAllocationElement", ex, "")
        End Try
        Return xmlGroupEl
    End Function

#End Region

#Region "Row helpers"

    ''' <summary>
    ''' A Group element with its metadata; a geometry type goes first in the metadata.
    ''' </summary>
    Private Function CreateGroupElement(ByVal xmlDoc As XmlDocument, ByVal group_name As String, ByVal strFieldDefs(,) As String, Optional ByVal geometry_type As String = "") As XmlElement
        ' CreateElement takes name/value pairs after the element name, giving here a Group element
        ' with a single Name attribute.
        Dim xmlGroupEl As XmlElement = CreateElement(xmlDoc, "Group", "Name", group_name)
        Dim xmlMetadataEl As XmlElement = CreateMetadataElement(xmlDoc, strFieldDefs)
        ' When the metadata has no children, FirstChild is Nothing, and InsertBefore then appends
        ' the property at the end, which is still the first position.
        If geometry_type.Length > 0 Then xmlMetadataEl.InsertBefore(CreateElement(xmlDoc, "Property", "Name", "GeometryType", "Value", geometry_type), xmlMetadataEl.FirstChild)
        xmlGroupEl.AppendChild(xmlMetadataEl)
        Return xmlGroupEl
    End Function

    ''' <summary>
    ''' An R element with SHAPE and MUID, or Nothing when the geometry gives no WKB string.
    ''' </summary>
    Private Function CreateFeatureRowElement(ByVal xmlDoc As XmlDocument, ByVal f As IFeature) As XmlElement
        ' An empty WKB string means no usable geometry. Every feature-based group relies on the
        ' Nothing result to skip such features.
        Dim strWKB As String = GetWKBStringFromGraphicObject(f.GraphicObject)
        If strWKB.Length = 0 Then Return Nothing
        ' Feature rows start with only SHAPE and MUID. Every other attribute is appended by the
        ' caller in the order it writes them.
        Return CreateElement(xmlDoc, "R", "SHAPE", strWKB, "MUID", f.sellaTiaID)
    End Function

    ''' <summary>
    ''' Adds the attribute only for a value that is not null: text as it is, numbers through
    ''' GetSQLFormOfNumber.
    ''' </summary>
    Private Sub AppendValueAttribute(ByVal xmlDoc As XmlDocument, ByVal xmlRowEl As XmlElement, ByVal name As String, ByVal value As Object)
        ' Both Nothing and DBNull are treated as null, so a missing item value and a database null
        ' both leave the attribute out.
        If value IsNot Nothing AndAlso value.GetType IsNot GetType(DBNull) Then
            ' A string is only trimmed, so a blank string still gives an attribute with an empty
            ' value. Any non-string value, not only numbers, goes to GetSQLFormOfNumber.
            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, name, If(TypeOf value Is String, value.ToString.Trim, GetSQLFormOfNumber(value))))
        End If
    End Sub

    ''' <summary>
    ''' NetTypeNo (empty for -1 or null), Description from poznamka, then the optional attributes.
    ''' </summary>
    Private Sub AppendCommonAttributes(ByVal xmlDoc As XmlDocument, ByVal xmlRowEl As XmlElement, ByVal f As IFeature,
                                       ByRef sOptionalAttributes As Dictionary(Of String, DataColumn), ByVal strFieldDefs(,) As String)
        Dim NetType As String = String.Empty
        ' For example, 2 gives NetTypeNo "2", while -1 or null give an empty NetTypeNo. The
        ' attribute itself is always written.
        If f.DataRow.Item("c_system_odvodneni").GetType IsNot GetType(DBNull) AndAlso Convert.ToInt32(f.DataRow.Item("c_system_odvodneni")) <> -1 Then
            NetType = Convert.ToInt32(f.DataRow.Item("c_system_odvodneni")).ToString
        End If
        ' NetTypeNo is appended even when empty, unlike Description, which is left out when
        ' poznamka is null.
        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", NetType))
        AppendValueAttribute(xmlDoc, xmlRowEl, "Description", f.DataRow.Item("poznamka"))
        ' Optional attributes come last so that a matching optional column, listed in
        ' strFieldDefs, overrides NetTypeNo or Description.
        AppendOptionalAttributes(xmlDoc, xmlRowEl, f, sOptionalAttributes, strFieldDefs)
    End Sub

    ''' <summary>
    ''' The optional attributes that the feature's table has and strFieldDefs lists: text cleaned
    ''' (empty text gives no attribute), a key ending in _S as a code (-1 and null give an empty
    ''' value), other values as numbers, null as the column's DefaultValue.
    ''' </summary>
    Private Sub AppendOptionalAttributes(ByVal xmlDoc As XmlDocument, ByVal xmlRowEl As XmlElement, ByVal f As IFeature,
                                         ByRef sOptionalAttributes As Dictionary(Of String, DataColumn), ByVal strFieldDefs(,) As String)
        ' A Nothing dictionary means no optional attributes, and the row is left as the caller
        ' built it.
        If sOptionalAttributes IsNot Nothing Then
            ' Attributes are appended in the dictionary's enumeration order.
            For Each kvp As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                ' A key needs both conditions: the feature's own table must have the column, and
                ' the group's field definitions must list it. Otherwise it is silently skipped.
                If f.Parent.DataTable.Columns.Contains(kvp.Key) AndAlso FieldDefinitionArrayContains(strFieldDefs, kvp.Key) Then
                    Dim value As Object = f.DataRow.Item(kvp.Key)
                    ' The type test uses the dictionary's DataColumn, not the feature table's
                    ' column of the same name. The two can differ in type.
                    If kvp.Value.DataType Is GetType(String) Then
                        ' DBNull.ToString gives an empty string, so a null text value falls into
                        ' the empty case below and produces no attribute.
                        Dim strVal As String = RemoveNonXMLCharsFromString(value.ToString)
                        If strVal.Length > 0 Then xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, strVal))
                    ElseIf kvp.Key.EndsWith("_S") Then
                        Dim strVal As String = String.Empty
                        ' For example, 3 gives "3", while -1 or null give an empty value. Unlike
                        ' text, the attribute is always written.
                        If value.GetType IsNot GetType(DBNull) AndAlso Convert.ToInt32(value) <> -1 Then strVal = Convert.ToInt32(value).ToString
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, strVal))
                    Else
                        ' A null is replaced by the DefaultValue of the dictionary's column before
                        ' formatting. This non-text, non-code attribute is therefore always
                        ' written.
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(If(value.GetType IsNot GetType(DBNull), value, kvp.Value.DefaultValue))))
                    End If
                End If
            Next
        End If
    End Sub

#End Region

End Module
