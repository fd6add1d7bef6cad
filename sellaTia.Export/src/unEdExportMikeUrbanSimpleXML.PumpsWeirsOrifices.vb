' Converts the enabled features of three feature tables (k_cerpadlo, k_preliv, k_otvor) into XML
' Group elements named msm_Pump, msm_Weir and msm_Orifice. Each function takes the same path: it
' builds a metadata element from its own field-definition array and puts a GeometryType property
' first. It then selects features through unEdService and adds one R element for each feature
' whose geometry gives a non-empty WKB string, all inside one Rows element. Source columns become
' target attributes, some through small code translations, and a caller-supplied dictionary of
' optional columns adds more attributes. Progress goes to unEdService.ProgressValue during the row
' loop, and any exception is logged through GlobalWriteError while the partly built Group is still
' returned.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Data
Imports System.Xml

Partial Module unEdExportMikeUrbanSimpleXML

#Region ""
    ''' <summary>
    ''' Builds the msm_Pump group from k_cerpadlo features. The caller owns xmlDoc and appends the
    ''' returned element itself; this function only creates nodes in that document.
    ''' sOptionalAttributes maps column names to DataColumn objects; its keys and the DataColumn
    ''' types decide which extra attributes are written. The function reads it and never changes it.
    ''' With boolSelectionOnly set, only selected features are exported.
    ''' </summary>
    Private Function CreatePumpTableElement(ByVal xmlDoc As XmlDocument,
                                            ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                            Optional boolSelectionOnly As Boolean = False) As XmlElement

        ' The return value is assigned before the Try. If any later step throws, the caller still
        ' gets a Group element, possibly without its Name attribute, metadata or rows.
        CreatePumpTableElement = xmlDoc.CreateElement("Group")

        Try
            ' The Name attribute tells the consumer which target table this group fills.
            CreatePumpTableElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_Pump"))

            ' Each row is {field name, type text, unit}, and it drives two things.
            ' CreateMetadataElement turns it into the group's field metadata, and
            ' FieldDefinitionArrayContains checks it so that only optional columns whose names
            ' appear here are exported. A column added to the source table is therefore only
            ' exported if its name is also added here.
            Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                             {"SHAPE", "Blob", "Meter"}, ' tohle bude skutecny wkb geometrie
                                             {"MUID", "Text(40)", ""},
                                             {"TypeNo", "Short Integer", ""},
                                             {"CapTypeNo", "Short Integer", ""},
                                             {"SpeedNo", "Short Integer", ""},
                                             {"QMaxSetID", "Text(40)", ""},
                                             {"Offset1", "Double", "Meter"},
                                             {"QMinSetID", "Text(40)", ""},
                                             {"Offset2", "Double", "Meter"},
                                             {"StartLevel", "Double", "Meter"},
                                             {"StopLevel", "Double", "Meter"},
                                             {"ControlTypeNo", "Short Integer", ""},
                                             {"AccTime", "Short Integer", "Second"},
                                             {"DecTime", "Short Integer", "Second"},
                                             {"WetWellSetPoint", "Double", "Meter"},
                                             {"DutyPoint", "Double", "CubicMeterPerSecond"},
                                             {"AssetName", "Text(40)", ""},
                                             {"DataSource", "Text(40)", ""},
                                             {"Description", "Text(255)", ""},
                                             {"NetTypeNo", "Short Integer", ""},
                                             {"Element_S", "Short Integer", ""},
                                             {"CapTypeNo_S", "Short Integer", ""},
                                             {"SpeedNo_S", "Short Integer", ""},
                                             {"QMaxSetID_S", "Short Integer", ""},
                                             {"Offset1_S", "Short Integer", ""},
                                             {"QMinSetID_S", "Short Integer", ""},
                                             {"Offset2_S", "Short Integer", ""},
                                             {"StartLevel_S", "Short Integer", ""},
                                             {"StopLevel_S", "Short Integer", ""},
                                             {"ControlTypeNo_S", "Short Integer", ""},
                                             {"AccTime_S", "Short Integer", ""},
                                             {"DecTime_S", "Short Integer", ""},
                                             {"WetWellSetPoint_S", "Short Integer", ""},
                                             {"Coupled2D", "Short Integer", ""}}

            ' The metadata is built from the same array that filters the optional attributes, so
            ' the declared fields and the attributes written always come from one list.
            Dim xmlMetadataEl As XmlElement = CreateMetadataElement(xmlDoc, strFieldDefs)

            'Creation of the geometry type metadatarecord (esriGeometryPolyline):
            Dim xmlGeomMetadataEl As XmlElement = CreateElement(xmlDoc, {"Property", "Name", "GeometryType", "Value", "esriGeometryPolyline"})
            ' InsertBefore on FirstChild makes the geometry type the first metadata entry, ahead
            ' of the field entries.
            xmlMetadataEl.InsertBefore(xmlGeomMetadataEl, xmlMetadataEl.FirstChild)

            ' Metadata is appended before Rows, so in the output it always comes first within the
            ' group.
            CreatePumpTableElement.AppendChild(xmlMetadataEl)

            ' This filter string goes to SelectFeatures. The default exports every enabled
            ' feature; the selection-only mode adds the SELECTED condition with "and".
            Dim strSelectionString As String = "ENABLED=True"
            If boolSelectionOnly Then
                strSelectionString = "ENABLED=True and SELECTED=True"
            End If
            ' The returned list may be Nothing or empty; the next check covers both cases.
            Dim lstCerpadla As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("k_cerpadlo").SelectFeatures(strSelectionString)

            ' With no features the group is returned with metadata only and no Rows element at
            ' all.
            If lstCerpadla IsNot Nothing AndAlso lstCerpadla.Count > 0 Then

                ' One Rows element gathers all R elements. It is attached to the group only after
                ' the loop, so a failure partway through the loop leaves the group without any
                ' rows.
                Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
                Dim xmlRowEl As XmlElement = Nothing

                Dim strWKB As String = String.Empty
                Dim intPercentEl As Integer
                Dim intLastPercentEl As Integer = 0
                ' Progress is reset to 0 before the first item, so the bar starts fresh for each
                ' table.
                unEdService.ProgressValue(intLastPercentEl)

                For i As Integer = 0 To lstCerpadla.Count - 1
                    ' "/" is floating division and CInt rounds to the nearest integer, with halves
                    ' going to the even value. For 3 pumps, i=0,1,2 gives 0, 33 (from 33.33) and
                    ' 67 (from 66.67). For 40 pumps, i=1 gives 2.5, which becomes 2. The divisor
                    ' Count - 1 + 1 is simply Count.
                    intPercentEl = CInt((100 * i) / (lstCerpadla.Count - 1 + 1))

                    ' Progress is only sent when the rounded percentage changes, so large tables
                    ' do not call ProgressValue for every feature.
                    If intPercentEl <> intLastPercentEl Then
                        intLastPercentEl = intPercentEl
                        unEdService.ProgressValue(intLastPercentEl)
                    End If

                    ' The geometry is converted to a WKB string here. That string is both the
                    ' SHAPE value and the test for whether the feature is exported at all.
                    strWKB = GetWKBStringFromGraphicObject(lstCerpadla.Item(i).GraphicObject)

                    ' Features without a usable geometry (empty WKB string) are skipped silently:
                    ' they get no R element and are not counted anywhere.
                    If strWKB.Length > 0 Then
                        xmlRowEl = xmlDoc.CreateElement("R")

                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "SHAPE", strWKB))
                        ' MUID is the feature's sellaTiaID, so every exported row carries that
                        ' identifier.
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MUID", lstCerpadla.Item(i).sellaTiaID))

                        ' Each source column is checked against DBNull before it is read. A null
                        ' column normally leaves its attribute out of the row, rather than writing
                        ' an empty value.
                        If lstCerpadla.Item(i).DataRow.Item("c_vypocet_typ").GetType IsNot GetType(System.DBNull) Then
                            ' Translates the calculation type into CapTypeNo: 2 gives "3", 3 gives
                            ' "2" and 4 gives "1". Any other value writes no CapTypeNo. For
                            ' example, c_vypocet_typ = 3 produces CapTypeNo="2".
                            Select Case CInt(lstCerpadla.Item(i).DataRow.Item("c_vypocet_typ"))
                                Case 2  'Q、H
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "CapTypeNo", "3"))
                                Case 3  'P
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "CapTypeNo", "2"))
                                Case 4
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "CapTypeNo", "1"))
                            End Select
                        End If

                        ' The Q/H curve name is copied as text into the QmaxSetID attribute.
                        If lstCerpadla.Item(i).DataRow.Item("c_qh_nazev").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "QmaxSetID", lstCerpadla.Item(i).DataRow.Item("c_qh_nazev").ToString))
                        End If

                        ' Numbers pass through GetSQLFormOfNumber, so every numeric attribute uses
                        ' that one text format (constant flow as DutyPoint, switch-on and
                        ' switch-off levels as StartLevel and StopLevel).
                        If lstCerpadla.Item(i).DataRow.Item("q_konst").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "DutyPoint", GetSQLFormOfNumber(lstCerpadla.Item(i).DataRow.Item("q_konst"))))
                        End If

                        If lstCerpadla.Item(i).DataRow.Item("zap_hladina").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "StartLevel", GetSQLFormOfNumber(lstCerpadla.Item(i).DataRow.Item("zap_hladina"))))
                        End If
                        If lstCerpadla.Item(i).DataRow.Item("vyp_hladina").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "StopLevel", GetSQLFormOfNumber(lstCerpadla.Item(i).DataRow.Item("vyp_hladina"))))
                        End If

                        ' NetType is reused below as a scratch integer for the optional "_S"
                        ' columns.
                        Dim NetType As Integer = 0

                        ' NetTypeNo is always written, unlike the attributes above. A DBNull
                        ' column or the value -1 writes an empty string; any other value writes
                        ' its integer text. For example, 2 gives NetTypeNo="2" and -1 gives
                        ' NetTypeNo="".
                        If lstCerpadla.Item(i).DataRow.Item("c_system_odvodneni").GetType IsNot GetType(System.DBNull) Then

                            NetType = Convert.ToInt32(lstCerpadla.Item(i).DataRow.Item("c_system_odvodneni"))

                            ' Here -1 is treated the same as a missing value.
                            If NetType <> -1 Then
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", NetType.ToString))
                            Else
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                            End If
                        Else
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                        End If

                        ' The note is trimmed before it is written as Description, so leading and
                        ' trailing spaces do not reach the output.
                        If lstCerpadla.Item(i).DataRow.Item("poznamka").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Description", lstCerpadla.Item(i).DataRow.Item("poznamka").ToString.Trim))
                        End If

                        ' The optional attributes are added last. XmlAttributeCollection.Append
                        ' replaces an existing attribute with the same name, so an optional key
                        ' such as Description overrides the value written above.
                        If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                            Dim strVal As String = String.Empty

                            For Each kvp As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                ' A key is skipped if the feature's own table has no column of
                                ' that name, so one dictionary can be shared across tables with
                                ' different columns.
                                If lstCerpadla.Item(i).Parent.DataTable.Columns.Contains(kvp.Key) Then

                                    ' A key is also skipped if it is not a declared field in
                                    ' strFieldDefs. Both checks must pass before a value is read.
                                    If FieldDefinitionArrayContains(strFieldDefs, kvp.Key) Then

                                        ' The branch follows the DataType of the dictionary's
                                        ' DataColumn, not the type of the value in the row. String
                                        ' columns come first, so a text column whose name ends in
                                        ' "_S" still takes this branch.
                                        If kvp.Value.DataType Is GetType(String) Then
                                            ' retezec
                                            strVal = RemoveNonXMLCharsFromString(lstCerpadla.Item(i).DataRow.Item(kvp.Key).ToString)
                                            ' An empty string, after non-XML characters are
                                            ' removed, leaves the attribute out. A DBNull value
                                            ' also ends up here, because its ToString is empty.
                                            If strVal.Length > 0 Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, strVal))
                                            End If
                                        ElseIf kvp.Key.Substring(kvp.Key.Length - 2, 2).Equals("_S") Then
                                            ' v k_np/k_npc jsou enum a pátá strana se tam ukládá jako string
                                            If lstCerpadla.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                ' For non-string columns ending in "_S", the value
                                                ' becomes an integer. As with NetTypeNo, -1 and
                                                ' DBNull both give an empty attribute; any other
                                                ' value gives its integer text.
                                                NetType = Convert.ToInt32(lstCerpadla.Item(i).DataRow.Item(kvp.Key))

                                                If NetType <> -1 Then
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, NetType.ToString))
                                                Else
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                                End If
                                            Else
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                            End If
                                        Else
                                            ' numeric
                                            If lstCerpadla.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(lstCerpadla.Item(i).DataRow.Item(kvp.Key))))
                                            Else
                                                ' A null value in another numeric column is replaced
                                                ' by the dictionary column's DefaultValue, formatted
                                                ' the same way. Numeric optional attributes are
                                                ' therefore always present on the row.
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(kvp.Value.DefaultValue)))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Only rows that passed the WKB check reach this point and are attached.
                        xmlRowsEl.AppendChild(xmlRowEl)
                    End If
                Next

                ' Rows goes onto the group only after every feature has been processed.
                CreatePumpTableElement.AppendChild(xmlRowsEl)
            End If

        Catch ex As Exception
            ' The exception is logged with the function name as context and not rethrown. The
            ' caller receives whatever the group held at that moment.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:" & "CreatePumpTableElement", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Builds the msm_Weir group from k_preliv features. The metadata, selection, progress, WKB
    ''' filtering, NetTypeNo, Description and optional-attribute steps match the pump function; only
    ''' the field list and the mapping of weir columns differ.
    ''' </summary>
    Private Function CreateWeirTableElement(ByVal xmlDoc As XmlDocument,
                                            ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                            Optional boolSelectionOnly As Boolean = False) As XmlElement

        ' As in the pump function, the group exists before the Try, so it is returned even after
        ' an error.
        CreateWeirTableElement = xmlDoc.CreateElement("Group")

        Try
            CreateWeirTableElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_Weir"))

            ' This field list both declares the weir metadata and decides which optional
            ' dictionary keys may be written for weirs.
            Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                             {"SHAPE", "Blob", "Meter"}, ' tohle bude skutecny wkb geometrie
                                             {"MUID", "Text(40)", ""},
                                             {"TypeNo", "Short Integer", ""},
                                             {"FlapNo", "Short Integer", ""},
                                             {"MethodNo", "Short Integer", ""},
                                             {"CrestLevel", "Double", "Meter"},
                                             {"CrestWidth", "Double", "Meter"},
                                             {"QHID", "Text(40)", ""},
                                             {"AngleNo", "Short Integer", "Degree"},
                                             {"Coeff", "Double", ""},
                                             {"ControlTypeNo", "Short Integer", ""},
                                             {"SourceLinkID", "Text(40)", ""},
                                             {"DestinationLinkID", "Text(40)", ""},
                                             {"WeirCrestID", "Text(40)", ""},
                                             {"AssetName", "Text(40)", ""},
                                             {"DataSource", "Text(40)", ""},
                                             {"Description", "Text(255)", ""},
                                             {"NetTypeNo", "Short Integer", ""},
                                             {"Element_S", "Short Integer", ""},
                                             {"TypeNo_S", "Short Integer", ""},
                                             {"FlapNo_S", "Short Integer", ""},
                                             {"MethodNo_S", "Short Integer", ""},
                                             {"CrestLevel_S", "Short Integer", ""},
                                             {"CrestWidth_S", "Short Integer", ""},
                                             {"QHID_S", "Short Integer", ""},
                                             {"AngleNo_S", "Short Integer", ""},
                                             {"Coeff_S", "Short Integer", ""},
                                             {"Coupled2D", "Short Integer", ""}}

            Dim xmlMetadataEl As XmlElement = CreateMetadataElement(xmlDoc, strFieldDefs)

            'Creation of the geometry type metadatarecord (esriGeometryPolyline):
            Dim xmlGeomMetadataEl As XmlElement = CreateElement(xmlDoc, {"Property", "Name", "GeometryType", "Value", "esriGeometryPolyline"})
            xmlMetadataEl.InsertBefore(xmlGeomMetadataEl, xmlMetadataEl.FirstChild)

            CreateWeirTableElement.AppendChild(xmlMetadataEl)

            Dim strSelectionString As String = "ENABLED=True"
            If boolSelectionOnly Then
                strSelectionString = "ENABLED=True and SELECTED=True"
            End If
            ' Weirs come from the k_preliv table, using the same ENABLED/SELECTED filter.
            Dim lstPrelivy As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("k_preliv").SelectFeatures(strSelectionString)

            ' Nothing or an empty list leaves the weir group with metadata only.
            If lstPrelivy IsNot Nothing AndAlso lstPrelivy.Count > 0 Then

                Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
                Dim xmlRowEl As XmlElement = Nothing

                Dim strWKB As String = String.Empty
                Dim intPercentEl As Integer
                Dim intLastPercentEl As Integer = 0
                unEdService.ProgressValue(intLastPercentEl)

                For i As Integer = 0 To lstPrelivy.Count - 1
                    ' The same percentage rule as for pumps: for 4 weirs the reported values are
                    ' 0, 25, 50 and 75.
                    intPercentEl = CInt((100 * i) / (lstPrelivy.Count - 1 + 1))

                    If intPercentEl <> intLastPercentEl Then
                        intLastPercentEl = intPercentEl
                        unEdService.ProgressValue(intLastPercentEl)
                    End If

                    strWKB = GetWKBStringFromGraphicObject(lstPrelivy.Item(i).GraphicObject)

                    If strWKB.Length > 0 Then
                        xmlRowEl = xmlDoc.CreateElement("R")

                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "SHAPE", strWKB))
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MUID", lstPrelivy.Item(i).sellaTiaID))

                        ' Only profile type 3 gives TypeNo "3". Every other non-null value gives
                        ' "1", and DBNull writes no TypeNo.
                        If lstPrelivy.Item(i).DataRow.Item("c_profil_typ").GetType IsNot GetType(System.DBNull) Then
                            Select Case CInt(lstPrelivy.Item(i).DataRow.Item("c_profil_typ"))
                                Case 3  'ostrý typ
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "3"))
                                Case Else
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))
                            End Select
                        End If

                        ' The calculation type chooses MethodNo. Only type 4 gives "1" and also
                        ' carries the Q/H curve name. Type 5 and every other non-null value give
                        ' "2".
                        If lstPrelivy.Item(i).DataRow.Item("c_vypocet_typ").GetType IsNot GetType(System.DBNull) Then
                            Select Case CInt(lstPrelivy.Item(i).DataRow.Item("c_vypocet_typ"))
                                Case 4  ' trapezový, Q/H vztah
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MethodNo", "1"))
                                    ' QHID is only written together with MethodNo 1. With other
                                    ' methods the curve name is ignored even when it is filled in.
                                    If lstPrelivy.Item(i).DataRow.Item("c_qh_nazev").GetType IsNot GetType(System.DBNull) Then
                                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "QHID", lstPrelivy.Item(i).DataRow.Item("c_qh_nazev").ToString))
                                    End If
                                ' Case 5 and Case Else write the same value.
                                Case 5  ' trapezový, součinitel=1
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MethodNo", "2"))
                                Case Else
                                    ' jiný, součinitel=1
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MethodNo", "2"))
                            End Select
                        End If
                        ' AngleNo is always written, taken from the feature's SubType: SubType 1
                        ' gives "0" and any other subtype gives "90".
                        If lstPrelivy.Item(i).SubType = 1 Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "AngleNo", "0"))
                        Else
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "AngleNo", "90"))
                        End If

                        ' Width (sirka) and edge level (uroven_hrany) are written only when not
                        ' null, through the same number formatting as the other numeric
                        ' attributes.
                        If lstPrelivy.Item(i).DataRow.Item("sirka").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Crestwidth", GetSQLFormOfNumber(lstPrelivy.Item(i).DataRow.Item("sirka"))))
                        End If

                        If lstPrelivy.Item(i).DataRow.Item("uroven_hrany").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Crestlevel", GetSQLFormOfNumber(lstPrelivy.Item(i).DataRow.Item("uroven_hrany"))))
                        End If

                        ' The calculation value vypocet_hodnota becomes the weir coefficient
                        ' Coeff. The orifice export uses the same column as DischargeCoeff.
                        If lstPrelivy.Item(i).DataRow.Item("vypocet_hodnota").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Coeff", GetSQLFormOfNumber(lstPrelivy.Item(i).DataRow.Item("vypocet_hodnota"))))
                        End If

                        Dim NetType As Integer = 0

                        ' Same NetTypeNo rule as for pumps: DBNull and -1 give an empty value;
                        ' anything else gives the integer text.
                        If lstPrelivy.Item(i).DataRow.Item("c_system_odvodneni").GetType IsNot GetType(System.DBNull) Then

                            NetType = Convert.ToInt32(lstPrelivy.Item(i).DataRow.Item("c_system_odvodneni"))

                            If NetType <> -1 Then
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", NetType.ToString))
                            Else
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                            End If
                        Else
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                        End If

                        If lstPrelivy.Item(i).DataRow.Item("poznamka").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Description", lstPrelivy.Item(i).DataRow.Item("poznamka").ToString.Trim))
                        End If

                        ' The optional attributes go through the same three-way handling as for
                        ' pumps and can replace attributes of the same name written above.
                        If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                            Dim strVal As String = String.Empty

                            For Each kvp As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                If lstPrelivy.Item(i).Parent.DataTable.Columns.Contains(kvp.Key) Then

                                    ' Only names that appear in the weir field list are written,
                                    ' so a key allowed for pumps (for example StartLevel) is
                                    ' dropped here.
                                    If FieldDefinitionArrayContains(strFieldDefs, kvp.Key) Then

                                        If kvp.Value.DataType Is GetType(String) Then
                                            ' retezec
                                            strVal = RemoveNonXMLCharsFromString(lstPrelivy.Item(i).DataRow.Item(kvp.Key).ToString)
                                            If strVal.Length > 0 Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, strVal))
                                            End If
                                        ElseIf kvp.Key.Substring(kvp.Key.Length - 2, 2).Equals("_S") Then
                                            ' v k_np/k_npc jsou enum a pátá strana se tam ukládá jako string
                                            If lstPrelivy.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                NetType = Convert.ToInt32(lstPrelivy.Item(i).DataRow.Item(kvp.Key))

                                                If NetType <> -1 Then
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, NetType.ToString))
                                                Else
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                                End If
                                            Else
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                            End If
                                        Else
                                            ' numeric
                                            If lstPrelivy.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(lstPrelivy.Item(i).DataRow.Item(kvp.Key))))
                                            Else
                                                ' A null numeric optional value falls back to the
                                                ' dictionary column's DefaultValue.
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(kvp.Value.DefaultValue)))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Only weirs with a non-empty WKB string get a row.
                        xmlRowsEl.AppendChild(xmlRowEl)
                    End If
                Next

                CreateWeirTableElement.AppendChild(xmlRowsEl)
            End If

        Catch ex As Exception
            ' Weir errors are logged under this function's name and the partial group is returned.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:" & "CreateWeirTableElement", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Builds the msm_Orifice group from k_otvor features. It uses the same pipeline as the pump
    ''' and weir functions, with orifice-specific profile, size and level mappings.
    ''' </summary>
    Private Function CreateOrificeTableElement(ByVal xmlDoc As XmlDocument,
                                               ByRef sOptionalAttributes As Dictionary(Of String, DataColumn),
                                               Optional boolSelectionOnly As Boolean = False) As XmlElement

        ' Created before the Try, so the caller always receives a group element.
        CreateOrificeTableElement = xmlDoc.CreateElement("Group")

        Try
            CreateOrificeTableElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_Orifice"))

            ' The orifice field list. Its names control both the metadata and which optional
            ' dictionary keys are accepted for orifices.
            Dim strFieldDefs(,) As String = {{"OBJECTID", "Long Integer", ""},
                                             {"SHAPE", "Blob", "Meter"}, ' tohle bude skutecny wkb geometrie
                                             {"MUID", "Text(40)", ""},
                                             {"TypeNo", "Short Integer", ""},
                                             {"InvertLevel", "Double", "Meter"},
                                             {"Diameter", "Double", "Meter"},
                                             {"Width", "Double", "Meter"},
                                             {"Height", "Double", "Meter"},
                                             {"CrsID", "Text(40)", ""},
                                             {"ControlTypeNo", "Short Integer", ""},
                                             {"FlapNo", "Short Integer", ""},
                                             {"DischargeCoeff", "Double", ""},
                                             {"AssetName", "Text(40)", ""},
                                             {"DataSource", "Text(40)", ""},
                                             {"Description", "Text(255)", ""},
                                             {"NetTypeNo", "Short Integer", ""},
                                             {"Element_S", "Short Integer", ""},
                                             {"TypeNo_S", "Short Integer", ""},
                                             {"InvertLevel_S", "Short Integer", ""},
                                             {"Diameter_S", "Short Integer", ""},
                                             {"Width_S", "Short Integer", ""},
                                             {"Height_S", "Short Integer", ""},
                                             {"CrsID_S", "Short Integer", ""},
                                             {"DischargeCoeff_S", "Short Integer", ""}}

            Dim xmlMetadataEl As XmlElement = CreateMetadataElement(xmlDoc, strFieldDefs)

            'Creation of the geometry type metadatarecord (esriGeometryPolyline):
            Dim xmlGeomMetadataEl As XmlElement = CreateElement(xmlDoc, {"Property", "Name", "GeometryType", "Value", "esriGeometryPolyline"})
            xmlMetadataEl.InsertBefore(xmlGeomMetadataEl, xmlMetadataEl.FirstChild)

            CreateOrificeTableElement.AppendChild(xmlMetadataEl)

            Dim strSelectionString As String = "ENABLED=True"
            If boolSelectionOnly Then
                strSelectionString = "ENABLED=True and SELECTED=True"
            End If
            ' Orifices come from the k_otvor table, filtered the same way as pumps and weirs.
            Dim lstOtvory As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("k_otvor").SelectFeatures(strSelectionString)

            If lstOtvory IsNot Nothing AndAlso lstOtvory.Count > 0 Then

                Dim xmlRowsEl As XmlElement = xmlDoc.CreateElement("Rows")
                Dim xmlRowEl As XmlElement = Nothing

                Dim strWKB As String = String.Empty
                Dim intPercentEl As Integer
                Dim intLastPercentEl As Integer = 0
                unEdService.ProgressValue(intLastPercentEl)

                For i As Integer = 0 To lstOtvory.Count - 1
                    ' Same rounding rule: for 8 orifices, i=1 gives 12.5, which rounds to 12
                    ' because halves go to the even value.
                    intPercentEl = CInt((100 * i) / (lstOtvory.Count - 1 + 1))

                    If intPercentEl <> intLastPercentEl Then
                        intLastPercentEl = intPercentEl
                        unEdService.ProgressValue(intLastPercentEl)
                    End If

                    strWKB = GetWKBStringFromGraphicObject(lstOtvory.Item(i).GraphicObject)

                    If strWKB.Length > 0 Then
                        xmlRowEl = xmlDoc.CreateElement("R")

                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "SHAPE", strWKB))
                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "MUID", lstOtvory.Item(i).sellaTiaID))

                        ' The profile type chooses TypeNo. DBNull writes no TypeNo and no CrsID.
                        If lstOtvory.Item(i).DataRow.Item("c_profil_typ").GetType IsNot GetType(System.DBNull) Then
                            Select Case CInt(lstOtvory.Item(i).DataRow.Item("c_profil_typ"))
                                ' Only a circular profile (0) gives TypeNo "2" and, if present,
                                ' the profile name as CrsID. Other profile types never write
                                ' CrsID.
                                Case 0  ' kruhový profil
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "2"))
                                    If lstOtvory.Item(i).DataRow.Item("c_profil_nazev").GetType IsNot GetType(System.DBNull) Then
                                        xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", lstOtvory.Item(i).DataRow.Item("c_profil_nazev").ToString))
                                    End If
                                ' Profile type 1 gives TypeNo "1".
                                Case 1
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))
                                ' Type 4 and every other value both give TypeNo "3", so the
                                ' separate Case 4 produces the same result as Case Else.
                                Case 4
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "3"))
                                Case Else
                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "3"))
                            End Select
                        End If

                        If lstOtvory.Item(i).DataRow.Item("sirka").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Width", GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item("sirka"))))
                        End If
                        ' The height column vyska is written twice, as Height and as Diameter, so
                        ' a circular orifice gets its diameter from the same value. For example,
                        ' vyska = 0.5 gives Height and Diameter with the same formatted text.
                        If lstOtvory.Item(i).DataRow.Item("vyska").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Height", GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item("vyska"))))
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Diameter", GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item("vyska"))))
                        End If
                        ' The edge level uroven_hrany becomes the invert level, and
                        ' vypocet_hodnota becomes DischargeCoeff.
                        If lstOtvory.Item(i).DataRow.Item("uroven_hrany").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Invertlevel", GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item("uroven_hrany"))))
                        End If
                        If lstOtvory.Item(i).DataRow.Item("vypocet_hodnota").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "DischargeCoeff", GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item("vypocet_hodnota"))))
                        End If

                        Dim NetType As Integer = 0

                        ' Same NetTypeNo rule as for pumps and weirs: an empty value for DBNull or
                        ' -1, otherwise the integer text.
                        If lstOtvory.Item(i).DataRow.Item("c_system_odvodneni").GetType IsNot GetType(System.DBNull) Then

                            NetType = Convert.ToInt32(lstOtvory.Item(i).DataRow.Item("c_system_odvodneni"))

                            If NetType <> -1 Then
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", NetType.ToString))
                            Else
                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                            End If
                        Else
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "NetTypeNo", String.Empty))
                        End If

                        If lstOtvory.Item(i).DataRow.Item("poznamka").GetType IsNot GetType(System.DBNull) Then
                            xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, "Description", lstOtvory.Item(i).DataRow.Item("poznamka").ToString.Trim))
                        End If

                        If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                            Dim strVal As String = String.Empty

                            For Each kvp As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                ' Optional keys must exist as columns in the feature's table and
                                ' as orifice field names before any value is read.
                                If lstOtvory.Item(i).Parent.DataTable.Columns.Contains(kvp.Key) Then

                                    If FieldDefinitionArrayContains(strFieldDefs, kvp.Key) Then

                                        ' String-typed dictionary columns are cleaned of non-XML
                                        ' characters and left out when empty. Other columns ending
                                        ' in "_S" become integers, where -1 or null gives an empty
                                        ' value. Remaining numeric columns are formatted as
                                        ' numbers.
                                        If kvp.Value.DataType Is GetType(String) Then
                                            ' retezec
                                            strVal = RemoveNonXMLCharsFromString(lstOtvory.Item(i).DataRow.Item(kvp.Key).ToString)
                                            If strVal.Length > 0 Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, strVal))
                                            End If
                                        ElseIf kvp.Key.Substring(kvp.Key.Length - 2, 2).Equals("_S") Then
                                            ' v k_np/k_npc jsou enum a pátá strana se tam ukládá jako string
                                            If lstOtvory.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                NetType = Convert.ToInt32(lstOtvory.Item(i).DataRow.Item(kvp.Key))

                                                If NetType <> -1 Then
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, NetType.ToString))
                                                Else
                                                    xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                                End If
                                            Else
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, String.Empty))
                                            End If
                                        Else
                                            ' numeric
                                            If lstOtvory.Item(i).DataRow.Item(kvp.Key).GetType IsNot GetType(System.DBNull) Then
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(lstOtvory.Item(i).DataRow.Item(kvp.Key))))
                                            Else
                                                ' A null numeric optional value is replaced by the
                                                ' dictionary column's DefaultValue, so the attribute
                                                ' is still written.
                                                xmlRowEl.Attributes.Append(CreateAttribute(xmlDoc, kvp.Key, GetSQLFormOfNumber(kvp.Value.DefaultValue)))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Each orifice with a non-empty WKB string adds exactly one R element.
                        xmlRowsEl.AppendChild(xmlRowEl)
                    End If
                Next

                ' Rows is attached only after the loop finishes.
                CreateOrificeTableElement.AppendChild(xmlRowsEl)
            End If

        Catch ex As Exception
            ' Orifice errors are logged with this function's name, and the group built so far is
            ' returned.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:" & "CreateOrificeTableElement", ex, "")
        End Try
    End Function


#End Region

End Module
