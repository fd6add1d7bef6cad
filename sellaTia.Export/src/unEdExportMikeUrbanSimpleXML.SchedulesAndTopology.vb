' Builds one "Group" element for each of these tables: pattern profiles, the pattern schedule,
' catchment parameters, link regulation, topology, topology data and nodes. Each group gets a
' fixed Name attribute, a metadata element built by CreateMetadataElement from a name/type/unit
' array and, when data exists, a "Rows" element of "R" rows carrying field values as attributes.
' Rows come from DataTables or feature lists obtained through unEdExportMain.unEdService, and each
' loop reports percentage progress through that same service. Profile rows point at schedule
' "ALL", the single row the schedule function writes, and both topology functions select the same
' r_reach features so TopoID matches MUID. Each function catches its own exceptions, passes them
' to GlobalWriteError and returns the group as built up to the failure.
Imports System.Xml
Imports sellaTia.Common
Imports unEd.IO
Imports sellaTia.TypeLib

Partial Friend Module unEdExportMikeUrbanSimpleXML

    ''' <summary>
    ''' Writes one profile row for each enabled c_data row whose typ equals 5. Each profile reuses
    ''' the row's nazev value as both its profile and pattern identifier and points at the shared
    ''' "ALL" schedule.
    ''' </summary>
    Private Function CreatePatternProfilesDataElement(ByVal xmlDoc As Xml.XmlDocument) As Xml.XmlElement

        ' The group is created outside the Try so that a failure later still leaves an element to
        ' return, holding whatever was appended before the exception.
        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_DPProfileD"))

            ' Each entry is field name, type text and an optional third value, empty here. The
            ' metadata lists OBJECTID, but the rows below never write an OBJECTID attribute, only
            ' the five fields after it.
            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"MUID", "Long Integer", String.Empty}, _
                                            {"ProfileID", "Text(40)", String.Empty}, _
                                            {"Sqn", "Long Integer", String.Empty}, _
                                            {"PatternID", "Text(40)", String.Empty}, _
                                            {"ScheduleID", "Text(40)", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRowElement As Xml.XmlElement = Nothing
            'row attributes
            Dim intMaxIndex As Int32 = 0
            Dim intLastProgress As Int32 = 0
            Dim intCurrentProgress As Int32
            ' Select filters the DataTable with an expression string, so the column names ENABLED
            ' and typ must exist in c_data or Select throws and the group is returned with
            ' metadata only.
            Dim drRows() As DataRow = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=5")
            ' With no matching rows no progress is reported and the Rows element stays empty, so
            ' the check further down leaves it out of the group.
            If drRows.Length > 0 Then
                intMaxIndex = drRows.Length - 1
                intLastProgress = 0
                ' Progress is reset to 0 before the loop so a value left over from a previous
                ' group does not stay on screen.
                unEdExportMain.unEdService.ProgressValue(intLastProgress)

                For i As Int32 = 0 To intMaxIndex
                    ' The division is floating point and the result is rounded into an Int32. For
                    ' 3 rows, i = 0, 1 and 2 give 0, 33 and 67, so the value never reaches 100
                    ' inside the loop.
                    intCurrentProgress = 100 * i / (intMaxIndex + 1)
                    ' ProgressValue is called only when the rounded percentage changes, so large
                    ' tables produce at most about a hundred progress calls instead of one per
                    ' row.
                    If intCurrentProgress <> intLastProgress Then
                        intLastProgress = intCurrentProgress
                        unEdExportMain.unEdService.ProgressValue(intLastProgress)
                    End If

                    xmlRowElement = xmlDoc.CreateElement("R")
                    ' MUID is the 1-based loop position, so the numbering follows the order Select
                    ' returns and is not taken from any column of the row.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MUID", (i + 1).ToString))
                    ' ProfileID and PatternID both come from the same nazev value, so each profile
                    ' maps to the pattern with the identical name.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ProfileID", drRows(i)("nazev").ToString))
                    ' Every profile has exactly one entry, so the sequence number is always 1.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", "1"))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "PatternID", drRows(i)("nazev").ToString))
                    ' "ALL" matches the MUID of the single schedule row written by
                    ' CreatePatternScheduleElement; changing one without the other breaks that
                    ' reference.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ScheduleID", "ALL"))

                    If Not xmlRowElement Is Nothing Then xmlParentRowsElement.AppendChild(xmlRowElement)
                Next
            End If

            ' The Rows element is attached only when at least one R row exists, so an empty
            ' selection yields a group with metadata alone.
            If xmlParentRowsElement.HasChildNodes Then xmlGroupElement.AppendChild(xmlParentRowsElement)

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePatternProfilesDataElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' Produces a fixed schedule group with one row, "ALL", in which every weekday, every day of
    ''' the month and every month flag is set to 1. It reads no data.
    ''' </summary>
    Private Function CreatePatternScheduleElement(ByVal xmlDoc As Xml.XmlDocument) As Xml.XmlElement

        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try

            ' The group name is fixed and the row MUID is "ALL". Profile rows built by
            ' CreatePatternProfilesDataElement reference that MUID through their ScheduleID.
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_DPSchedule"))

            ' Column names here must match the attribute names generated in the loops below
            ' (WeekDay1 to WeekDay7, MonthDay1 to MonthDay31, Month1 to Month12), otherwise the
            ' row carries fields the metadata does not declare.
            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"MUID", "Text(40)", String.Empty}, _
                                            {"DaysNo", "Short Integer", String.Empty}, _
                                            {"WeekDay1", "Short Integer", String.Empty}, _
                                            {"WeekDay2", "Short Integer", String.Empty}, _
                                            {"WeekDay3", "Short Integer", String.Empty}, _
                                            {"WeekDay4", "Short Integer", String.Empty}, _
                                            {"WeekDay5", "Short Integer", String.Empty}, _
                                            {"WeekDay6", "Short Integer", String.Empty}, _
                                            {"WeekDay7", "Short Integer", String.Empty}, _
                                            {"DatesNo", "Short Integer", String.Empty}, _
                                            {"MonthDay1", "Short Integer", String.Empty}, _
                                            {"MonthDay2", "Short Integer", String.Empty}, _
                                            {"MonthDay3", "Short Integer", String.Empty}, _
                                            {"MonthDay4", "Short Integer", String.Empty}, _
                                            {"MonthDay5", "Short Integer", String.Empty}, _
                                            {"MonthDay6", "Short Integer", String.Empty}, _
                                            {"MonthDay7", "Short Integer", String.Empty}, _
                                            {"MonthDay8", "Short Integer", String.Empty}, _
                                            {"MonthDay9", "Short Integer", String.Empty}, _
                                            {"MonthDay10", "Short Integer", String.Empty}, _
                                            {"MonthDay11", "Short Integer", String.Empty}, _
                                            {"MonthDay12", "Short Integer", String.Empty}, _
                                            {"MonthDay13", "Short Integer", String.Empty}, _
                                            {"MonthDay14", "Short Integer", String.Empty}, _
                                            {"MonthDay15", "Short Integer", String.Empty}, _
                                            {"MonthDay16", "Short Integer", String.Empty}, _
                                            {"MonthDay17", "Short Integer", String.Empty}, _
                                            {"MonthDay18", "Short Integer", String.Empty}, _
                                            {"MonthDay19", "Short Integer", String.Empty}, _
                                            {"MonthDay20", "Short Integer", String.Empty}, _
                                            {"MonthDay21", "Short Integer", String.Empty}, _
                                            {"MonthDay22", "Short Integer", String.Empty}, _
                                            {"MonthDay23", "Short Integer", String.Empty}, _
                                            {"MonthDay24", "Short Integer", String.Empty}, _
                                            {"MonthDay25", "Short Integer", String.Empty}, _
                                            {"MonthDay26", "Short Integer", String.Empty}, _
                                            {"MonthDay27", "Short Integer", String.Empty}, _
                                            {"MonthDay28", "Short Integer", String.Empty}, _
                                            {"MonthDay29", "Short Integer", String.Empty}, _
                                            {"MonthDay30", "Short Integer", String.Empty}, _
                                            {"MonthDay31", "Short Integer", String.Empty}, _
                                            {"MonthsNo", "Short Integer", String.Empty}, _
                                            {"Month1", "Short Integer", String.Empty}, _
                                            {"Month2", "Short Integer", String.Empty}, _
                                            {"Month3", "Short Integer", String.Empty}, _
                                            {"Month4", "Short Integer", String.Empty}, _
                                            {"Month5", "Short Integer", String.Empty}, _
                                            {"Month6", "Short Integer", String.Empty}, _
                                            {"Month7", "Short Integer", String.Empty}, _
                                            {"Month8", "Short Integer", String.Empty}, _
                                            {"Month9", "Short Integer", String.Empty}, _
                                            {"Month10", "Short Integer", String.Empty}, _
                                            {"Month11", "Short Integer", String.Empty}, _
                                            {"Month12", "Short Integer", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
            ' The single row is created up front rather than in a loop, since the schedule has
            ' exactly one entry.
            Dim xmlRowElement As Xml.XmlElement = xmlDoc.CreateElement("R")
            'row attributes

            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MUID", "ALL"))
            ' DaysNo, DatesNo and MonthsNo are written as 1 alongside their flag sets. Together
            ' with MUID the row holds 1 + 8 + 32 + 13 = 54 attributes, every metadata field except
            ' OBJECTID.
            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "DaysNo", "1"))
            ' The attribute name is built by concatenating the prefix and the counter, giving
            ' WeekDay1 through WeekDay7, each set to 1.
            For i As Int32 = 1 To 7
                xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "WeekDay" & CStr(i), "1"))
            Next
            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "DatesNo", "1"))
            ' Thirty-one day-of-month flags, MonthDay1 to MonthDay31, all set to 1 regardless of
            ' month length.
            For i As Int32 = 1 To 31
                xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MonthDay" & CStr(i), "1"))
            Next
            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MonthsNo", "1"))
            ' Twelve month flags, Month1 to Month12, all set to 1.
            For i As Int32 = 1 To 12
                xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Month" & CStr(i), "1"))
            Next

            If Not xmlRowElement Is Nothing Then xmlParentRowsElement.AppendChild(xmlRowElement)
            ' The row is always appended just above, so in normal runs the Rows element is always
            ' attached.
            If xmlParentRowsElement.HasChildNodes Then xmlGroupElement.AppendChild(xmlParentRowsElement)

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreatePatternScheduleElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' Copies every row of the msm_HParA DataTable into the group, with no ENABLED or selection
    ''' filter, converting the two numeric fields through unEdExportMain.GetSQLFormOfNumber.
    ''' </summary>
    Private Function CreateListOfCatchmentParameterElement(ByVal xmlDoc As Xml.XmlDocument) As Xml.XmlElement


        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_HParA"))

            ' The third entry of each definition carries a unit name such as Meter or Minute where
            ' one applies and is empty otherwise.
            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"MUID", "Text(40)", String.Empty}, _
                                            {"RedFactor", "Double", "OnePerOne"}, _
                                            {"InitLoss", "Double", "Meter"}, _
                                            {"ConcTime", "Long Integer", "Minute"}, _
                                            {"TAMethodNo", "Short Integer", String.Empty}, _
                                            {"TACurveID", "Text(40)", String.Empty}, _
                                            {"TACoeff", "Double", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            ' If Table returns no entry for this name, the DataTable access throws and the group
            ' is returned with only its metadata.
            Dim Table As DataTable = unEdExportMain.unEdService.Table("msm_HParA").DataTable

            ' Here the Rows element is created and attached only inside this branch, so an empty
            ' table gives a group without Rows.
            If Table.Rows.Count > 0 Then
                Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
                Dim xmlRowElement As Xml.XmlElement = Nothing
                Dim intMaxIndex As Int32 = Table.Rows.Count - 1
                Dim intLastProgress As Int32 = 0
                Dim intCurrentProgress As Int32

                unEdExportMain.unEdService.ProgressValue(intLastProgress)
                For i As Int32 = 0 To intMaxIndex
                    ' Same progress formula as the other loops: for 4 rows the values are 0, 25,
                    ' 50 and 75, and ProgressValue is skipped for the first row because 0 was
                    ' already reported.
                    intCurrentProgress = 100 * i / (intMaxIndex + 1)
                    If intCurrentProgress <> intLastProgress Then
                        intLastProgress = intCurrentProgress
                        unEdExportMain.unEdService.ProgressValue(intLastProgress)
                    End If
                    xmlRowElement = xmlDoc.CreateElement("R")
                    ' Rows are read by position, so the output order is the DataTable's current
                    ' row order.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MUID", Table.Rows(i)("MUID").ToString))
                    ' RedFactor is turned into a string before formatting, while InitLoss on the
                    ' next line passes the raw field value. Both rely on GetSQLFormOfNumber to
                    ' produce the number text.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "RedFactor", unEdExportMain.GetSQLFormOfNumber(Table.Rows(i)("RedFactor").ToString)))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "InitLoss", unEdExportMain.GetSQLFormOfNumber(Table.Rows(i)("InitLoss"))))
                    ' For the remaining fields ToString is used directly. A DBNull value turns
                    ' into an empty string, so missing values become empty attributes rather than
                    ' absent ones.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ConcTime", Table.Rows(i)("ConcTime").ToString))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TAMethodNo", Table.Rows(i)("TAMethodNo").ToString))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TACurveID", Table.Rows(i)("TACurveID").ToString))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TACoeff", Table.Rows(i)("TACoeff").ToString))
                    ' Each row is appended unconditionally, so every table row yields one R
                    ' element.
                    xmlParentRowsElement.AppendChild(xmlRowElement)
                Next
                xmlGroupElement.AppendChild(xmlParentRowsElement)
            End If

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateListOfCatchmentParameterElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' Writes one row for each msm_PasReg entry that has a LinkID. TypeNo is remapped on the way
    ''' out, and null fields become empty attributes.
    ''' </summary>
    Private Function CreateListOfLinkRegulationElement(ByVal xmlDoc As Xml.XmlDocument) As Xml.XmlElement

        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try

            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_PasReg"))

            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"LinkID", "Text(40)", String.Empty}, _
                                            {"TypeNo", "Short Integer", String.Empty}, _
                                            {"FunctionID", "Text(40)", String.Empty}, _
                                            {"ControlNodeAID", "Text(40)", String.Empty}, _
                                            {"ControlNodeBID", "Text(40)", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            ' The whole table is read without an ENABLED or selection filter.
            Dim Table As DataTable = unEdExportMain.unEdService.Table("msm_PasReg").DataTable

            ' The Rows element is attached whenever the table has rows, even if every row is
            ' skipped for a null LinkID, in which case an empty Rows element is written.
            If Table.Rows.Count > 0 Then

                Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
                Dim xmlRowElement As Xml.XmlElement = Nothing
                Dim strLinkID As String
                ' intTypeNo is declared outside the loop but is reassigned before every use, so no
                ' value carries over from one row to the next.
                Dim intTypeNo As Int32 = -1
                Dim intMaxIndex As Int32 = Table.Rows.Count - 1
                Dim intLastProgress As Int32 = 0
                Dim intCurrentProgress As Int32

                unEdExportMain.unEdService.ProgressValue(intLastProgress)
                For i As Int32 = 0 To intMaxIndex
                    intCurrentProgress = 100 * i / (intMaxIndex + 1)
                    If intCurrentProgress <> intLastProgress Then
                        intLastProgress = intCurrentProgress
                        unEdExportMain.unEdService.ProgressValue(intLastProgress)
                    End If

                    ' Rows whose LinkID is DBNull are skipped entirely, because a regulation row
                    ' without a link cannot be referenced.
                    If Not Table.Rows(i)("LinkID").GetType Is GetType(DBNull) Then
                        strLinkID = Table.Rows(i)("LinkID").ToString

                        xmlRowElement = xmlDoc.CreateElement("R")
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "LinkID", strLinkID))
                        If Not TypeOf (Table.Rows(i)("TypeNo")) Is DBNull Then
                            ' CInt throws on a value that cannot be converted to an integer. That
                            ' exception ends the whole loop through the Catch below and leaves the
                            ' group with the rows written so far.
                            intTypeNo = CInt(Table.Rows(i)("TypeNo"))
                            ' Value 3 is written as 1 and value 2 stays 2; any other value, for
                            ' example 5, passes through unchanged as "5".
                            Select Case intTypeNo
                                Case 2
                                    intTypeNo = 2
                                Case 3
                                    intTypeNo = 1
                            End Select
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", intTypeNo.ToString))
                        Else
                            ' A null TypeNo still produces the attribute, with an empty value, so
                            ' every written row carries a TypeNo field.
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", String.Empty))
                        End If
                        ' FunctionID and ControlNodeAID follow the same pattern: the value as
                        ' text, or an empty attribute when the field is DBNull.
                        If Not TypeOf (Table.Rows(i)("FunctionID")) Is DBNull Then
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "FunctionID", Table.Rows(i)("FunctionID").ToString))
                        Else
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "FunctionID", String.Empty))
                        End If
                        If Not TypeOf (Table.Rows(i)("ControlNodeAID")) Is DBNull Then
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ControlNodeAID", Table.Rows(i)("ControlNodeAID").ToString))
                        Else
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ControlNodeAID", String.Empty))
                        End If
                        ' ControlNodeBID has no Else branch, so a DBNull value leaves the
                        ' attribute out of the row instead of writing it empty.
                        If Not TypeOf (Table.Rows(i)("ControlNodeBID")) Is DBNull Then
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "ControlNodeBID", Table.Rows(i)("ControlNodeBID").ToString))
                        End If

                        xmlParentRowsElement.AppendChild(xmlRowElement)

                    End If

                Next
                xmlGroupElement.AppendChild(xmlParentRowsElement)
            End If

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateListOfLinkRegulationElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' Lists the r_reach features as topology entries, numbered from 1, with each feature's
    ''' sellaTiaID as MUID. When boolSelectionOnly is True, only enabled features that are also
    ''' selected are listed.
    ''' </summary>
    Private Function CreateDataTopoTableElement(ByVal xmlDoc As Xml.XmlDocument, _
                                                Optional ByVal boolSelectionOnly As Boolean = False) As Xml.XmlElement

        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_Topo"))

            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"MUID", "Text(40)", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            'pouze rozsirim Select
            Dim strSelect As String = "ENABLED=True"
            ' The filter must stay identical to the one in CreateDataTopoDataElement, so that
            ' every TopoID written there has a matching MUID here.
            If boolSelectionOnly Then strSelect = "ENABLED=True and SELECTED=True"

            Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRowElement As Xml.XmlElement = Nothing
            Dim intMaxIndex As Int32 = 0
            Dim intLastProgress As Int32 = 0
            ' SelectFeatures may return Nothing, which the check below handles the same way as an
            ' empty list.
            Dim ListOfFeatures As List(Of IFeature) = unEdExportMain.unEdService.Table("r_reach").SelectFeatures(strSelect)
            Dim intCurrentProgress As Int32

            'row attributes
            If Not ListOfFeatures Is Nothing AndAlso ListOfFeatures.Count > 0 Then
                intMaxIndex = ListOfFeatures.Count - 1
                intLastProgress = 0
                unEdExportMain.unEdService.ProgressValue(intLastProgress)

                For i As Int32 = 0 To intMaxIndex
                    intCurrentProgress = 100 * i / (intMaxIndex + 1)
                    If intCurrentProgress <> intLastProgress Then
                        intLastProgress = intCurrentProgress
                        unEdExportMain.unEdService.ProgressValue(intLastProgress)
                    End If
                    xmlRowElement = xmlDoc.CreateElement("R")
                    ' OBJECTID is the 1-based position in the feature list, so the same feature
                    ' can get a different id if the selection changes.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "OBJECTID", CStr(i + 1)))
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "MUID", ListOfFeatures.Item(i).sellaTiaID))
                    xmlParentRowsElement.AppendChild(xmlRowElement)
                Next
            End If
            ' An empty feature list leaves the group with metadata only.
            If xmlParentRowsElement.HasChildNodes Then xmlGroupElement.AppendChild(xmlParentRowsElement)

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateDataTopoTableElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' For each selected r_reach feature, writes one or two cross-section rows. The first is at
    ''' chainage 0, from the start junction. The second, only when the end junction is an r_junction
    ''' with a cross section, is at the reach length.
    ''' </summary>
    Private Function CreateDataTopoDataElement(ByVal xmlDoc As Xml.XmlDocument, _
                                               Optional ByVal boolSelectionOnly As Boolean = False) As Xml.XmlElement

        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "ms_TopoD"))

            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"TopoID", "Text(40)", String.Empty}, _
                                            {"Sqn", "Long Integer", String.Empty}, _
                                            {"CrsID", "Text(40)", String.Empty}, _
                                            {"Chainage", "Double", "Meter"}, _
                                            {"BottomLevel", "Double", "Meter"}, _
                                            {"VarManNo", "Short Integer", String.Empty}, _
                                            {"ManningTop", "Double", "Manning"}, _
                                            {"ManningBottom", "Double", "Manning"}, _
                                            {"ManningExp", "Double", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            'pouze rozsirim Select
            Dim strSelect As String = "ENABLED=True"
            If boolSelectionOnly Then strSelect = "ENABLED=True and SELECTED=True"

            Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRowElement As Xml.XmlElement = Nothing
            Dim intMaxIndex As Int32 = 0
            Dim intLastProgress As Int32 = 0
            ' intOBJECTID runs across all reaches rather than per reach. Reach A with two rows and
            ' reach B with one get ids 1, 2 and 3.
            Dim intOBJECTID As Int32 = 1
            Dim ListOfFeatures As List(Of IFeature) = unEdExportMain.unEdService.Table("r_reach").SelectFeatures(strSelect)
            Dim intCurrentProgress As Int32

            'row attributes
            If Not ListOfFeatures Is Nothing AndAlso ListOfFeatures.Count > 0 Then
                ' These locals are overwritten at the top of every iteration, either with a
                ' resolved feature or with Nothing, so a junction from a previous reach never
                ' leaks into the next.
                Dim ftTempFromJunction As IFeature = Nothing
                Dim ftTempToJunction As IFeature = Nothing
                Dim dLength As Double = 0
                intMaxIndex = ListOfFeatures.Count - 1
                intLastProgress = 0
                unEdExportMain.unEdService.ProgressValue(intLastProgress)

                For i As Int32 = 0 To intMaxIndex
                    intCurrentProgress = 100 * i / (intMaxIndex + 1)
                    If intCurrentProgress <> intLastProgress Then
                        intLastProgress = intCurrentProgress
                        unEdExportMain.unEdService.ProgressValue(intLastProgress)
                    End If

                    ' A connection is resolved only when it exists and both its table name and
                    ' feature id are non-empty. The feature is then looked up through the table
                    ' named by the connection.
                    If Not ListOfFeatures.Item(i).FromConnection Is Nothing AndAlso _
                       ListOfFeatures.Item(i).FromConnection.FeatureTable.Length > 0 AndAlso _
                       ListOfFeatures.Item(i).FromConnection.FeatureID.Length > 0 Then

                        ftTempFromJunction = unEdExportMain.unEdService.Table(ListOfFeatures.Item(i).FromConnection.FeatureTable).Feature(ListOfFeatures.Item(i).FromConnection.FeatureID)
                    Else
                        ftTempFromJunction = Nothing
                    End If

                    If Not ListOfFeatures.Item(i).ToConnection Is Nothing AndAlso _
                       ListOfFeatures.Item(i).ToConnection.FeatureTable.Length > 0 AndAlso _
                       ListOfFeatures.Item(i).ToConnection.FeatureID.Length > 0 Then

                        ftTempToJunction = unEdExportMain.unEdService.Table(ListOfFeatures.Item(i).ToConnection.FeatureTable).Feature(ListOfFeatures.Item(i).ToConnection.FeatureID)
                    Else
                        ftTempToJunction = Nothing
                    End If
                    'prvni FromJunction
                    xmlRowElement = xmlDoc.CreateElement("R")

                    ' The counter is advanced right after use, on the same line, so the next row
                    ' gets the following id.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "OBJECTID", CStr(intOBJECTID))) : intOBJECTID += 1
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TopoID", ListOfFeatures.Item(i).sellaTiaID))
                    ' The start row is always written for every reach, even when neither junction
                    ' supplies a cross section or bottom level.
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", "1"))
                    ' The start row takes its cross section from the start junction when that
                    ' feature belongs to r_junction and has a non-null c_r_cross_section. Failing
                    ' that, it falls back to the end junction under the same conditions; if
                    ' neither qualifies, CrsID is left out.
                    If (Not ftTempFromJunction Is Nothing) AndAlso _
                       ftTempFromJunction.Parent.Name.Equals("r_junction") AndAlso _
                       ftTempFromJunction.DataRow("c_r_cross_section").GetType IsNot GetType(DBNull) Then
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", ftTempFromJunction.DataRow("c_r_cross_section").ToString))
                    ElseIf (Not ftTempToJunction Is Nothing) AndAlso _
                           ftTempToJunction.Parent.Name.Equals("r_junction") AndAlso _
                           ftTempToJunction.DataRow("c_r_cross_section").GetType IsNot GetType(DBNull) Then
                        ' In the fallback case the end junction's cross section is used at
                        ' chainage 0, and the second row below repeats the same CrsID at the reach
                        ' length.
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", ftTempToJunction.DataRow("c_r_cross_section").ToString))
                    End If
                    xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Chainage", "0"))
                    ' Unlike the cross-section check, this check does not test the parent table
                    ' name. The start connection's row must therefore have a dno column whatever
                    ' table it belongs to, or the lookup throws and ends the group.
                    If (Not ftTempFromJunction Is Nothing) AndAlso _
                       ftTempFromJunction.DataRow("dno").GetType IsNot GetType(DBNull) Then
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "BottomLevel", unEdExportMain.GetSQLFormOfNumber(ftTempFromJunction.DataRow("dno"))))
                    End If
                    xmlParentRowsElement.AppendChild(xmlRowElement)

                    'pokud koncovy junction ma napojeni
                    If (Not ftTempToJunction Is Nothing) AndAlso _
                       ftTempToJunction.Parent.Name.Equals("r_junction") AndAlso _
                       ftTempToJunction.DataRow("c_r_cross_section").GetType IsNot GetType(DBNull) Then

                        xmlRowElement = xmlDoc.CreateElement("R")

                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "OBJECTID", CStr(intOBJECTID))) : intOBJECTID += 1
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "TopoID", ListOfFeatures.Item(i).sellaTiaID))
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Sqn", "2"))
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "CrsID", ftTempToJunction.DataRow("c_r_cross_section").ToString))
                        ' The stored length is preferred and made positive with Math.Abs, so
                        ' -152.34567 becomes 152.34567. When the length is DBNull, the polyline
                        ' length of the reach geometry is used instead.
                        If ListOfFeatures.Item(i).DataRow("length").GetType IsNot GetType(DBNull) Then
                            dLength = Math.Abs(CDbl(ListOfFeatures.Item(i).DataRow("length")))
                        Else
                            dLength = LengthOfPolyline(ListOfFeatures.Item(i).GraphicObject.Vertexes)
                        End If
                        ' The chainage is rounded to three decimals before formatting, so
                        ' 152.34567 is written from 152.346.
                        xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "Chainage", unEdExportMain.GetSQLFormOfNumber(Math.Round(dLength, 3))))
                        ' The end junction is already known to be an r_junction here, so only a
                        ' null dno needs to be checked before writing BottomLevel.
                        If ftTempToJunction.DataRow("dno").GetType IsNot GetType(DBNull) Then
                            xmlRowElement.Attributes.Append(CreateAttribute(xmlDoc, "BottomLevel", unEdExportMain.GetSQLFormOfNumber(ftTempToJunction.DataRow("dno"))))
                        End If
                        xmlParentRowsElement.AppendChild(xmlRowElement)
                    End If
                Next
            End If

            If xmlParentRowsElement.HasChildNodes Then xmlGroupElement.AppendChild(xmlParentRowsElement)

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateDataTopoDataElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

    ''' <summary>
    ''' Builds the node group from two sources: enabled k_uzel features, then enabled r_junction
    ''' features with SUB_TYPE 1 or 2. Each feature is handed to its own row builder, which receives
    ''' sOptionalAttributes and the metadata definition.
    ''' </summary>
    Private Function CreateNodeTableElement(ByVal xmlDoc As Xml.XmlDocument, _
                                            ByRef sOptionalAttributes As Dictionary(Of String, DataColumn), _
                                            Optional ByVal boolSelectionOnly As Boolean = False) As Xml.XmlElement

        Dim xmlGroupElement As Xml.XmlElement = xmlDoc.CreateElement("Group")
        Try
            xmlGroupElement.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_Node"))

            ' This array is passed on to both row builders, so adding, removing or reordering a
            ' field here also affects the rows they produce.
            Dim MetadataDef(,) As String = {{"OBJECTID", "Long Integer", String.Empty}, _
                                            {"SHAPE", "Blob", "Meter"}, _
                                            {"MUID", "Text(40)", String.Empty}, _
                                            {"TypeNo", "Short Integer", String.Empty}, _
                                            {"InvertLevel", "Double", "Meter"}, _
                                            {"GroundLevel", "Double", "Meter"}, _
                                            {"Diameter", "Double", "Meter"}, _
                                            {"GeometryID", "Text(40)", String.Empty}, _
                                            {"CriticalLevel", "Double", "Meter"}, _
                                            {"LossParID", "Text(40)", String.Empty}, _
                                            {"LossParNo", "Short Integer", String.Empty}, _
                                            {"OutletShapeNo", "Short Integer", String.Empty}, _
                                            {"LossTypeNo", "Short Integer", String.Empty}, _
                                            {"LossCoeff", "Double", String.Empty}, _
                                            {"EffAreaNo", "Short Integer", String.Empty}, _
                                            {"PMTypeNo", "Short Integer", String.Empty}, _
                                            {"PMLevel", "Double", "Meter"}, _
                                            {"CoverTypeNo", "Short Integer", String.Empty}, _
                                            {"BufferPressure", "Double", "Meter"}, _
                                            {"SpillCoef", "Double", String.Empty}, _
                                            {"QHTypeNo", "Short Integer", String.Empty}, _
                                            {"OutletQHID", "Text(40)", String.Empty}, _
                                            {"InletControlNo", "Short Integer", String.Empty}, _
                                            {"MaxInlet", "Double", "CubicMeterPerSecond"}, _
                                            {"AssetName", "Text(40)", String.Empty}, _
                                            {"DataSource", "Text(40)", String.Empty}, _
                                            {"Description", "Text(255)", String.Empty}, _
                                            {"SubModelNo", "Short Integer", String.Empty}, _
                                            {"NetTypeNo", "Short Integer", String.Empty}, _
                                            {"Element_S", "Short Integer", String.Empty}, _
                                            {"InvertLevel_S", "Short Integer", String.Empty}, _
                                            {"GroundLevel_S", "Short Integer", String.Empty}, _
                                            {"Diameter_S", "Short Integer", String.Empty}, _
                                            {"Geometry_S", "Short Integer", String.Empty}, _
                                            {"Coupling_2D", "Short Integer", String.Empty}, _
                                            {"CouplingMethod_2D", "Short Integer", String.Empty}, _
                                            {"MaxFlow_2D", "Double", "CubicMeterPerSecond"}, _
                                            {"InletArea_2D", "Double", "SquareMeter"}, _
                                            {"QdH_2D", "Double", "Meter"}, _
                                            {"OrificeCoef_2D", "Double", String.Empty}, _
                                            {"CrestWidth_2D", "Double", "Meter"}, _
                                            {"ScaleFactor_2D", "Double", String.Empty}, _
                                            {"Exponent_2D", "Double", String.Empty}, _
                                            {"SMFLAG", "Short Integer", String.Empty}, _
                                            {"PorosityFill", "Double", String.Empty}, _
                                            {"KfsSide", "Double", "MeterPerSecond"}, _
                                            {"KfsBottomNo", "Short Integer", String.Empty}, _
                                            {"KfsBottom", "Double", "MeterPerSecond"}, _
                                            {"InfiltrationNo", "Short Integer", String.Empty}, _
                                            {"ConstantValue", "Double", "MeterPerSecond"}, _
                                            {"InitialWL", "Double", "Meter"}, _
                                            {"Freeboard_2D", "Double", String.Empty}, _
                                            {"DQTable_2D", "Text(50)", String.Empty}}

            Dim xmlMetadataElement As Xml.XmlElement = CreateMetadataElement(xmlDoc, MetadataDef)
            ' CreateElement receives the element name followed by name/value pairs, here producing
            ' a Property element for GeometryType with the value esriGeometryPoint.
            Dim xmlElement As Xml.XmlElement = CreateElement(xmlDoc, New String() {"Property", "Name", "GeometryType", "Value", "esriGeometryPoint"})
            ' Inserting before FirstChild places the geometry-type property ahead of all field
            ' definitions in the metadata element.
            xmlMetadataElement.InsertBefore(xmlElement, xmlMetadataElement.FirstChild)

            xmlGroupElement.AppendChild(xmlMetadataElement)

            'pouze rozsirim Select
            Dim strSelect As String = "ENABLED=True"
            ' The same filter is reused below with an extra SUB_TYPE clause, so it has to remain a
            ' valid expression to which " AND (...)" can be appended.
            If boolSelectionOnly Then strSelect = "ENABLED=True AND SELECTED=True"

            Dim xmlParentRowsElement As Xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRowElement As Xml.XmlElement = Nothing
            Dim MaxIndex As Int32 = 0
            Dim LastProge As Int32 = 0
            Dim ListOfFeatures As List(Of IFeature) = unEdExportMain.unEdService.Table("k_uzel").SelectFeatures(strSelect)
            Dim CurrentProge As Int32

            'row attributes
            If Not ListOfFeatures Is Nothing AndAlso ListOfFeatures.Count > 0 Then
                MaxIndex = ListOfFeatures.Count - 1
                LastProge = 0
                unEdExportMain.unEdService.ProgressValue(LastProge)

                For i As Int32 = 0 To MaxIndex
                    ' Progress restarts at 0 for each of the two feature lists, so the bar runs up
                    ' twice during this group.
                    CurrentProge = 100 * i / (MaxIndex + 1)
                    If CurrentProge <> LastProge Then
                        LastProge = CurrentProge
                        unEdExportMain.unEdService.ProgressValue(LastProge)
                    End If
                    ' The row builder may return Nothing, and such features are left out without
                    ' affecting the rows around them.
                    xmlRowElement = CreateNodeTableElement_FromSewerNode(xmlDoc, sOptionalAttributes, MetadataDef, ListOfFeatures.Item(i))
                    If Not xmlRowElement Is Nothing Then xmlParentRowsElement.AppendChild(xmlRowElement)
                Next
            End If

            ' With boolSelectionOnly the combined filter reads "ENABLED=True AND SELECTED=True AND
            ' (SUB_TYPE=1 OR SUB_TYPE=2)". The parentheses keep the OR from overriding the earlier
            ' conditions.
            ListOfFeatures = unEdExportMain.unEdService.Table("r_junction").SelectFeatures(strSelect & " AND (SUB_TYPE=1 OR SUB_TYPE=2)")

            If Not ListOfFeatures Is Nothing AndAlso ListOfFeatures.Count > 0 Then
                MaxIndex = ListOfFeatures.Count - 1
                LastProge = 0
                unEdExportMain.unEdService.ProgressValue(LastProge)

                For i As Int32 = 0 To MaxIndex
                    CurrentProge = 100 * i / (MaxIndex + 1)
                    If CurrentProge <> LastProge Then
                        LastProge = CurrentProge
                        unEdExportMain.unEdService.ProgressValue(LastProge)
                    End If
                    ' River junction rows are appended after all sewer node rows, so sewer nodes
                    ' always come first in the output.
                    xmlRowElement = CreateNodeTableElement_FromRiverJunctions(xmlDoc, sOptionalAttributes, MetadataDef, ListOfFeatures.Item(i))
                    If Not xmlRowElement Is Nothing Then xmlParentRowsElement.AppendChild(xmlRowElement)
                Next
            End If

            ' If neither source yields a row, the group holds only its metadata with the
            ' geometry-type property.
            If xmlParentRowsElement.HasChildNodes Then xmlGroupElement.AppendChild(xmlParentRowsElement)

        Catch exc As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:CreateNodeTableElement", exc, "")
        End Try

        Return xmlGroupElement
    End Function

End Module
