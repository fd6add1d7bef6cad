' Imports a LandXML file into the program's feature tables, turning coordinate points, alignments,
' pipe networks and parcels into point, line and polygon features. LoadLandXmlFile is the only
' public entry point: it checks the root element, binds the document's default namespace to the
' prefix "ns", reads Units, and then handles each top-level group in a fixed order. Units must
' come first, because linearUnit and diameterUnit are module state that every coordinate and size
' conversion reads through GetUnitValueInMeters. The geometry helpers parse whitespace-separated
' point text, convert it to meters, and join CoordGeom segments (lines, arcs, spirals) into one
' point list. Each loader catches its own exceptions and logs them through GlobalWriteError, so a
' failing element is skipped rather than ending the whole import.
Imports System.Xml

Module unEdImportLandXML

#Region "API constants"

    ''' <summary>
    ''' Factors that GetUnitValueInMeters uses to convert lengths to meters. Foot and mile are given
    ''' directly in meters; the inch is given in millimeters, so the converter also divides by 1000.
    ''' </summary>
    Private Const foot_to_meter As Double = 0.3048
    Private Const inch_to_milimeter As Double = 25.4
    ''' <summary>
    ''' Written as a ratio so the survey foot keeps its full precision, about 0.3048006 m. That is
    ''' slightly longer than the international foot, so 1000 survey feet come to about 304.8006 m
    ''' instead of 304.8 m.
    ''' </summary>
    Private Const us_survey_foot_to_meter As Double = 1200.0 / 3937.0
    Private Const mile_to_meter As Double = 1609.344
    ''' <summary>
    ''' Units that GetEnumUnits can recognise from the Units element. Each value has its own branch
    ''' in GetUnitValueInMeters, which turns a reading in that unit into meters.
    ''' </summary>
    Private Enum enumUnit
        Metric_meter

        Metric_millimeter

        Metric_centimeter

        Metric_kilometer

        Imperial_foot

        Imperial_usSurveyFoot

        Imperial_inch

        Imperial_mile
    End Enum
#End Region

#Region "API variables"
    ''' <summary>
    ''' Module-level state, set by LoadUnits and read by every conversion below. LoadLandXmlFile
    ''' resets these to their defaults before each file, so a file without a Units element is read
    ''' in meters and millimeters.
    ''' </summary>
    Private linearUnit As enumUnit = enumUnit.Metric_meter
    Private diameterUnit As enumUnit = enumUnit.Metric_millimeter
#End Region

#Region "Public Load LandXML format"

    ''' <summary>
    ''' Reads one LandXML file and adds a feature table for each group that yields at least one
    ''' feature. Pipe networks are the exception: they are written into tables that unEdService
    ''' already holds. A missing file does nothing, and a root not named LandXML shows an error
    ''' message and stops. Any exception is logged once here, so the groups after the failing step
    ''' are not imported.
    ''' </summary>
    Public Sub LoadLandXmlFile(ByVal strFileName As String)
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlD As New XmlDocument
                ' With no resolver, XmlDocument does not fetch external resources such as DTDs or
                ' external entities that the file refers to while it loads.
                xmlD.XmlResolver = Nothing
                xmlD.Load(strFileName)

                Dim root As XmlNode = xmlD.DocumentElement
                ' The name comparison is exact and case-sensitive, so the root has to be named
                ' LandXML with no prefix.
                If Not (String.Equals(root.Name, "LandXML")) Then
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_LandXML_file"), strFileName, vbCrLf),
                                    unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"),
                                      MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' XPath with a namespace manager does not match elements in a default namespace
                ' unless they carry a prefix. Every query below therefore uses "ns:", bound here
                ' to the URI in the root's xmlns attribute.
                Dim nsm As New XmlNamespaceManager(xmlD.NameTable)
                nsm.AddNamespace("ns", GetElementAttributeValue(root, "xmlns"))

                ' Units is read only when exactly one such element exists. Otherwise every value
                ' uses the default units set here in linearUnit and diameterUnit.
                linearUnit = enumUnit.Metric_meter
                diameterUnit = enumUnit.Metric_millimeter
                ' Only direct children of the root are queried, so a Units element nested deeper
                ' is not seen.
                Dim collNodes As XmlNodeList = root.SelectNodes("ns:Units", nsm)
                If collNodes.Count = 1 Then LoadUnits(collNodes(0), nsm)

                ' Several CgPoints groups can exist. Only the first one can be the source group
                ' holding coordinates, and the later groups only tag points that the source
                ' already created.
                collNodes = root.SelectNodes("ns:CgPoints", nsm)
                If collNodes.Count > 0 Then
                    Dim tableCgPoints As sellaTia.TypeLib.IFeatureTable = Nothing
                    IniTableForLandXML(strFileName, "CgPoints", tableCgPoints)
                    ' Maps each point's name attribute to the index of its feature.
                    ' LoadCgPoints_SourceType fills the map, and LoadCgPoints_ReferenceType reads
                    ' it to find the feature a pntRef points to.
                    Dim dict_of_cgpoint_indexes As New Dictionary(Of String, Integer)
                    For i As Integer = 0 To collNodes.Count - 1
                        ' The first group counts as the source when it has no name attribute. A
                        ' named first group, like every later group, is read as a reference group,
                        ' and then it creates no point features.
                        If i = 0 AndAlso Not ElementContainsAttribute(collNodes.Item(i), "name") Then
                            LoadCgPoints_SourceType(collNodes.Item(i), nsm, dict_of_cgpoint_indexes, tableCgPoints)
                        Else
                            LoadCgPoints_ReferenceType(collNodes.Item(i), nsm, dict_of_cgpoint_indexes, tableCgPoints)
                        End If
                    Next
                    ' The table is registered only when it holds features, so a file whose
                    ' CgPoints are only references adds no empty table.
                    If tableCgPoints.Features.Count > 0 Then
                        unEdService.AddTable(tableCgPoints)
                    End If
                    tableCgPoints = Nothing
                End If

                collNodes = root.SelectNodes("ns:Alignments", nsm)
                If collNodes.Count > 0 Then
                    Dim tableAlignments As sellaTia.TypeLib.IFeatureTable = Nothing
                    IniTableForLandXML(strFileName, "Alignments", tableAlignments)
                    ' One counter is passed ByRef through every Alignments group, so feature
                    ' indexes keep rising across groups: with two groups of three features each,
                    ' the second group starts at index 3.
                    Dim index As Integer = 0
                    For i As Integer = 0 To collNodes.Count - 1
                        LoadAlignments(collNodes.Item(i), nsm, index, tableAlignments)
                    Next
                    If tableAlignments.Features.Count > 0 Then
                        unEdService.AddTable(tableAlignments)
                    End If
                    tableAlignments = Nothing
                End If

                ' Each PipeNetwork writes into the shared tables that unEdService already holds,
                ' so no new table is created here. The two counters carry on across networks, so
                ' structure and pipe indexes stay unique for the whole file.
                collNodes = root.SelectNodes("ns:PipeNetworks/ns:PipeNetwork", nsm)
                If collNodes.Count > 0 Then
                    Dim struct_index As Integer = 0
                    Dim pipe_index As Integer = 0
                    For i As Integer = 0 To collNodes.Count - 1
                        LoadPipeNetworks_FillObvebex4Tables(collNodes.Item(i), nsm, struct_index, pipe_index)
                    Next
                End If

                ' GetElementsByTagName matches by qualified name anywhere in the document, not
                ' only under Parcels directly below the root, and it needs no namespace manager.
                ' The namespace manager is still passed on, because LoadParcels uses XPath.
                collNodes = xmlD.GetElementsByTagName("Parcel")
                If collNodes.Count > 0 Then
                    Dim tableParcels As sellaTia.TypeLib.IFeatureTable = Nothing
                    IniTableForLandXML(strFileName, "Parcels", tableParcels)
                    Dim index As Integer = 0
                    For i As Integer = 0 To collNodes.Count - 1
                        LoadParcels(collNodes.Item(i), nsm, index, tableParcels)
                    Next
                    If tableParcels.Features.Count > 0 Then
                        unEdService.AddTable(tableParcels)
                    End If
                    tableParcels = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any exception that a loader below did not catch ends the import here. Tables already
            ' added through AddTable stay added.
            GlobalWriteError("unEdImportLandXML:LoadLandXmlFile", ex, "")
        End Try
    End Sub
#End Region

#Region "LandXML Load Units"

    ''' <summary>
    ''' Reads the unit attributes only when Units has exactly one child, such as a single Metric or
    ''' Imperial element. A missing or empty attribute leaves the default that LoadLandXmlFile set
    ''' just before.
    ''' </summary>
    Private Sub LoadUnits(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager)

        If root.HasChildNodes AndAlso root.ChildNodes.Count = 1 Then
            Dim strValue As String = GetElementAttributeValue(root.ChildNodes(0), "linearUnit")
            ' For example, linearUnit="foot" makes every coordinate and elevation read afterwards
            ' be multiplied by 0.3048.
            If strValue.Length > 0 Then linearUnit = GetEnumUnits(strValue)
            strValue = GetElementAttributeValue(root.ChildNodes(0), "diameterUnit")
            If strValue.Length > 0 Then diameterUnit = GetEnumUnits(strValue)
        End If
    End Sub

    ''' <summary>
    ''' Maps a LandXML unit name to enumUnit by exact, case-sensitive comparison. For example,
    ''' "USSurveyFoot" gives Imperial_usSurveyFoot.
    ''' </summary>
    Private Function GetEnumUnits(ByVal str As String) As enumUnit

        If str.Equals("meter") Then
            Return enumUnit.Metric_meter
        ElseIf str.Equals("millimeter") Then
            Return enumUnit.Metric_millimeter
        ElseIf str.Equals("centimeter") Then
            Return enumUnit.Metric_centimeter
        ElseIf str.Equals("kilometer") Then
            Return enumUnit.Metric_kilometer
        ElseIf str.Equals("foot") Then
            Return enumUnit.Imperial_foot
        ElseIf str.Equals("USSurveyFoot") Then
            Return enumUnit.Imperial_usSurveyFoot
        ElseIf str.Equals("inch") Then
            Return enumUnit.Imperial_inch
        ElseIf str.Equals("mile") Then
            Return enumUnit.Imperial_mile
        Else
            ' Any unrecognised text, including a name that differs only in letter case, falls back
            ' to meters, so its values are taken unconverted.
            Return enumUnit.Metric_meter
        End If
    End Function
#End Region

#Region "LandXML Load CgPoints"

    ''' <summary>
    ''' Creates one point feature for each CgPoint in the source group, with feature index i and the
    ''' name text i + 1. The optional name, code and desc attributes go into the _name, _code and
    ''' _desc columns. A non-empty name is also stored in the dictionary with the value i; reference
    ''' groups later use that value as the feature's position, which matches when these are the
    ''' table's first features.
    ''' </summary>
    Private Sub LoadCgPoints_SourceType(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef dict_of_cgpoint_indexes As Dictionary(Of String, Integer), ByRef objTableCgPoints As TypeLib.IFeatureTable)
        Try
            Dim collCgPointsNodes As System.Xml.XmlNodeList = root.SelectNodes("ns:CgPoint", nsm)
            If collCgPointsNodes IsNot Nothing AndAlso collCgPointsNodes.Count > 0 Then

                Dim objNewFeature As sellaTia.TypeLib.IFeature = Nothing
                Dim lstPoints As List(Of sellaTia.TypeLib.unEdPoint) = Nothing
                Dim strValue As String = String.Empty

                For i As Integer = 0 To collCgPointsNodes.Count - 1
                    ' LoadPnt2D3D reads the point text in the current linearUnit. A point with
                    ' fewer than two numbers throws, and the Catch below then skips the rest of
                    ' this group.
                    Dim pnt As TypeLib.unEdPoint = LoadPnt2D3D(collCgPointsNodes.Item(i))
                    lstPoints = New List(Of TypeLib.unEdPoint)
                    lstPoints.Add(pnt)
                    objNewFeature = CreateNewFeature(i, TypeLib.enumGraphicObjectType.Point, lstPoints)
                    objTableCgPoints.FeatureAdd(objNewFeature)

                    strValue = GetElementAttributeValue(collCgPointsNodes.Item(i), "name")
                    If strValue.Length > 0 Then
                        ' Names have to be unique within the source group. A repeated name makes
                        ' Dictionary.Add throw, and the Catch then stops processing the remaining
                        ' points. The feature for the repeated point has already been added by
                        ' that time.
                        dict_of_cgpoint_indexes.Add(strValue, i)
                        objNewFeature.DataRow("_name") = strValue
                    End If
                    strValue = GetElementAttributeValue(collCgPointsNodes.Item(i), "code")
                    If strValue.Length > 0 Then objNewFeature.DataRow("_code") = strValue
                    strValue = GetElementAttributeValue(collCgPointsNodes.Item(i), "desc")
                    If strValue.Length > 0 Then objNewFeature.DataRow("_desc") = strValue
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCgPoints_SourceType", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes this group's name attribute into the CgPoints_name column of each source point it
    ''' references through pntRef. When a point is listed in several groups, the last group
    ''' processed leaves its name in the column.
    ''' </summary>
    Private Sub LoadCgPoints_ReferenceType(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByVal dict_of_cgpoint_indexes As Dictionary(Of String, Integer), ByRef objTableCgPoints As TypeLib.IFeatureTable)
        Try
            Dim collCgPointsNodes As System.Xml.XmlNodeList = root.SelectNodes("ns:CgPoint", nsm)
            If collCgPointsNodes IsNot Nothing AndAlso collCgPointsNodes.Count > 0 Then

                Dim strValue As String = String.Empty

                For i As Integer = 0 To collCgPointsNodes.Count - 1
                    strValue = GetElementAttributeValue(collCgPointsNodes.Item(i), "pntRef")
                    If strValue.Length > 0 Then
                        ' With no source group the dictionary is empty and every reference is
                        ' skipped. A pntRef that names no source point throws
                        ' KeyNotFoundException; the Catch logs it and ends this group.
                        If dict_of_cgpoint_indexes.Count > 0 Then
                            objTableCgPoints.Features(dict_of_cgpoint_indexes(strValue)).DataRow("CgPoints_name") = GetElementAttributeValue(root, "name")
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCgPoints_ReferenceType", ex, "")
        End Try
    End Sub

#End Region

#Region "LandXML Load Alignments"

    ''' <summary>
    ''' Turns each Alignment that has CoordGeom with at least two points into features. An alignment
    ''' without a usable profile gives a single feature. Otherwise it gives one feature for each
    ''' profile series, built from the horizontal line and that series. Every feature receives the
    ''' alignment and group names when those are present, and counter is advanced by one for each
    ''' feature created.
    ''' </summary>
    Private Sub LoadAlignments(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef counter As Integer, ByRef objTableAlignments As TypeLib.IFeatureTable)
        Try
            Dim strAlignments_name As String = GetElementAttributeValue(root, "name")
            Dim collAlignmentNodes As System.Xml.XmlNodeList = root.SelectNodes("ns:Alignment", nsm)
            If collAlignmentNodes IsNot Nothing AndAlso collAlignmentNodes.Count > 0 Then

                Dim objNewFeature As sellaTia.TypeLib.IFeature = Nothing
                Dim lstHorizontal As List(Of TypeLib.unEdPoint) = Nothing
                Dim lstVertical As List(Of List(Of TypeLib.unEdPoint)) = Nothing
                Dim lstIntersectionPoints As List(Of TypeLib.unEdPoint) = Nothing
                Dim ProfileName As String = String.Empty
                Dim lst_ProfSurf_name As List(Of String) = Nothing
                Dim lst_ProfAlign_name As List(Of String) = Nothing
                Dim str_name As String = String.Empty
                Dim elNode As XmlNode = Nothing

                For i As Integer = 0 To collAlignmentNodes.Count - 1
                    ' An alignment without CoordGeom, or whose geometry gives at most one point,
                    ' is skipped without creating a feature or advancing the counter.
                    elNode = collAlignmentNodes.Item(i).SelectSingleNode("ns:CoordGeom", nsm)
                    If elNode Is Nothing Then Continue For
                    lstHorizontal = LoadCoordGeom(elNode, nsm)
                    If lstHorizontal Is Nothing OrElse lstHorizontal.Count <= 1 Then Continue For
                    str_name = GetElementAttributeValue(collAlignmentNodes.Item(i), "name")
                    elNode = collAlignmentNodes.Item(i).SelectSingleNode("ns:Profile", nsm)
                    ' LoadProfile fills lst_ProfSurf_name and lst_ProfAlign_name, which run
                    ' parallel to the returned list: entry j of each list describes the same
                    ' vertical series.
                    lstVertical = If(elNode Is Nothing, Nothing, LoadProfile(elNode, nsm, lst_ProfSurf_name, lst_ProfAlign_name))
                    ' Without a Profile, or with one that gives no points, the alignment is stored
                    ' as its plain horizontal line.
                    If lstVertical Is Nothing Then
                        objNewFeature = CreateNewFeature(counter, TypeLib.enumGraphicObjectType.UsekObjekt, lstHorizontal)
                        objTableAlignments.FeatureAdd(objNewFeature)
                        If str_name.Length > 0 Then objNewFeature.DataRow("Alignment_name") = str_name
                        If strAlignments_name.Length > 0 Then objNewFeature.DataRow("Alignments_name") = strAlignments_name
                        counter += 1
                        Continue For
                    End If
                    ' elNode still refers to the Profile element here, so this reads the profile's
                    ' own name. It is shared by every series of this alignment.
                    ProfileName = GetElementAttributeValue(elNode, "name")

                    For j As Integer = 0 To lstVertical.Count - 1
                        ' Each vertical series is combined with the same horizontal point list.
                        ' With one ProfSurf and two ProfAlign children, for example, this
                        ' alignment produces three features with consecutive counter values.
                        lstIntersectionPoints = unEdImportMath.GetIntersectionOfHorizontalAndVerticalPointLists(lstHorizontal, lstVertical(j))
                        objNewFeature = CreateNewFeature(counter, TypeLib.enumGraphicObjectType.UsekObjekt, lstIntersectionPoints)
                        objTableAlignments.FeatureAdd(objNewFeature)
                        ' Only one of the two names is non-empty for any entry j, so each feature
                        ' records whether its series came from a ProfSurf or from a ProfAlign.
                        If lst_ProfAlign_name(j).Length > 0 Then objNewFeature.DataRow("ProfAlign_name") = lst_ProfAlign_name(j)
                        If lst_ProfSurf_name(j).Length > 0 Then objNewFeature.DataRow("ProfSurf_name") = lst_ProfSurf_name(j)
                        If ProfileName.Length > 0 Then objNewFeature.DataRow("Profile_name") = ProfileName
                        If str_name.Length > 0 Then objNewFeature.DataRow("Alignment_name") = str_name
                        If strAlignments_name.Length > 0 Then objNewFeature.DataRow("Alignments_name") = strAlignments_name
                        counter += 1
                    Next
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCgPoints_ReferenceType", ex, "")
        End Try
    End Sub

#Region "Load CoordGeom"
    ''' <summary>
    ''' Joins the Line, IrregularLine, Curve and Spiral children of a CoordGeom, in document order,
    ''' into one point list. Other child kinds, and parts that yield fewer than two points, are
    ''' ignored. The list is returned even after an error, holding the points gathered up to that
    ''' moment, and it is empty when no part was usable.
    ''' </summary>
    Private Function LoadCoordGeom(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim list_of_points As New List(Of TypeLib.unEdPoint)
        Try
            If root.HasChildNodes Then
                Dim list_of_part_points As List(Of TypeLib.unEdPoint) = Nothing

                For i As Integer = 0 To root.ChildNodes.Count - 1
                    ' Names are compared without the namespace, which matches the unprefixed
                    ' elements of a document that uses a default namespace.
                    Select Case root.ChildNodes(i).Name
                        Case "Line"
                            list_of_part_points = LoadCoordGeom_Line(root.ChildNodes(i), nsm)
                        Case "IrregularLine"
                            list_of_part_points = LoadCoordGeom_IrregularLine(root.ChildNodes(i), nsm)
                        Case "Curve"
                            list_of_part_points = LoadCoordGeom_Curve(root.ChildNodes(i), nsm)
                        Case "Spiral"
                            list_of_part_points = LoadCoordGeom_Spiral(root.ChildNodes(i), nsm)
                        Case Else
                            list_of_part_points = Nothing
                    End Select
                    If list_of_part_points IsNot Nothing AndAlso list_of_part_points.Count > 1 Then
                        If list_of_points.Count = 0 Then
                            list_of_points.AddRange(list_of_part_points)
                        Else
                            ' Consecutive segments usually share a vertex. When the previous end
                            ' point and the next start point lie within 0.001 m, the duplicate is
                            ' dropped. For example, a line (0,0)-(10,0) followed by a curve of
                            ' five points starting at (10,0) gives 2 + 5 - 1 = 6 points.
                            If unEdImportMath.PointToPointDistance(list_of_points(list_of_points.Count - 1), list_of_part_points(0)) < 0.001 Then
                                list_of_points.RemoveAt(list_of_points.Count - 1)
                            End If
                            list_of_points.AddRange(list_of_part_points)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCoordGeom", ex, "")
        End Try
        Return list_of_points
    End Function

    ''' <summary>
    ''' Returns the two points Start and End. When either element is missing it returns Nothing,
    ''' which LoadCoordGeom then skips.
    ''' </summary>
    Private Function LoadCoordGeom_Line(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim list_of_points As List(Of TypeLib.unEdPoint) = Nothing

        Try
            Dim elNode As XmlNode = root.SelectSingleNode("ns:Start", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntStart As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:End", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntEnd As TypeLib.unEdPoint = LoadPnt2D3D(elNode)

            list_of_points = New List(Of TypeLib.unEdPoint)
            list_of_points.Add(pntStart)
            list_of_points.Add(pntEnd)

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCoordGeom_Line", ex, "")
        End Try

        Return list_of_points
    End Function

    ''' <summary>
    ''' Requires Start and End. When the segment has an embedded PntList2D it takes all of that
    ''' list's points; otherwise it takes PntList3D, and PntList2D wins when both exist. Only when
    ''' neither list exists does it fall back to the two end points. The embedded list is used as it
    ''' stands, so its first and last points come from the list, not from Start and End.
    ''' </summary>
    Private Function LoadCoordGeom_IrregularLine(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim list_of_points As List(Of TypeLib.unEdPoint) = Nothing

        Try
            Dim elNode As XmlNode = root.SelectSingleNode("ns:Start", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntStart As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:End", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntEnd As TypeLib.unEdPoint = LoadPnt2D3D(elNode)

            Dim list_of_include_points As List(Of TypeLib.unEdPoint) = Nothing
            elNode = root.SelectSingleNode("ns:PntList2D", nsm)
            If elNode IsNot Nothing Then
                list_of_include_points = LoadPntList2D(elNode)
            Else
                elNode = root.SelectSingleNode("ns:PntList3D", nsm)
                If elNode IsNot Nothing Then
                    list_of_include_points = LoadPntList3D(elNode)
                End If
            End If

            list_of_points = New List(Of TypeLib.unEdPoint)
            If list_of_include_points IsNot Nothing Then
                list_of_points.AddRange(list_of_include_points)
            Else
                list_of_points.Add(pntStart)
                list_of_points.Add(pntEnd)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCoordGeom_IrregularLine", ex, "")
        End Try

        Return list_of_points
    End Function

    ''' <summary>
    ''' Approximates a circular arc by a point list from unEdImportMath.GetPointsOf_ARC, using
    ''' Start, End and Center. The distances from the centre to Start and to End are measured
    ''' separately, so both radii are passed through even when they differ slightly. Missing Start,
    ''' End or Center makes the method return Nothing.
    ''' </summary>
    Private Function LoadCoordGeom_Curve(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim list_of_points As List(Of TypeLib.unEdPoint) = Nothing

        Try
            Dim elNode As XmlNode = root.SelectSingleNode("ns:Start", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntStart As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:End", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntEnd As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:Center", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntCenter As TypeLib.unEdPoint = LoadPnt2D3D(elNode)

            'rot attribute has a value "ccw" or "cw"
            Dim strRot As String = GetElementAttributeValue(root, "rot")

            Dim rRadius_Start As Double = unEdImportMath.PointToPointDistance(pntCenter, pntStart)
            Dim rRadius_End As Double = unEdImportMath.PointToPointDistance(pntCenter, pntEnd)
            Dim rStartAngle As Double = unEdImportMath.AngleOfLine_Smernice(pntCenter.X, pntCenter.Y, pntStart.X, pntStart.Y)
            Dim rEndAngle As Double = unEdImportMath.AngleOfLine_Smernice(pntCenter.X, pntCenter.Y, pntEnd.X, pntEnd.Y)

            list_of_points = New List(Of TypeLib.unEdPoint)

            ' For "ccw" the angles are passed from start to end; any other rot value, including an
            ' empty one, swaps them. The same routine therefore covers both turning directions.
            If String.Equals(strRot, "ccw") Then
                unEdImportMath.GetPointsOf_ARC(pntCenter.X, pntCenter.Y, rRadius_Start, rRadius_End, rStartAngle, rEndAngle, list_of_points, 0, True)
            Else
                unEdImportMath.GetPointsOf_ARC(pntCenter.X, pntCenter.Y, rRadius_Start, rRadius_End, rEndAngle, rStartAngle, list_of_points, 0, True)
            End If
            ' rStartAngle is reused here to hold a distance, not an angle. If the generated list
            ' does not begin within 0.001 m of Start, it is reversed so that the points run from
            ' Start to End like the other segment kinds, which keeps the joining in LoadCoordGeom
            ' correct.
            rStartAngle = unEdImportMath.PointToPointDistance(pntStart, list_of_points(0))

            If rStartAngle > 0.001 Then list_of_points.Reverse()

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCoordGeom_Curve", ex, "")
        End Try

        Return list_of_points
    End Function

    ''' <summary>
    ''' Approximates a spiral by a spline through three control points in the order Start, PI, End.
    ''' It returns Nothing when any of the three elements is missing. As with curves, the result is
    ''' reversed when it does not begin within 0.001 m of Start.
    ''' </summary>
    Private Function LoadCoordGeom_Spiral(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim list_of_points As List(Of TypeLib.unEdPoint) = Nothing

        Try
            Dim elNode As XmlNode = root.SelectSingleNode("ns:Start", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntStart As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:End", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntEnd As TypeLib.unEdPoint = LoadPnt2D3D(elNode)
            elNode = root.SelectSingleNode("ns:PI", nsm)
            If elNode Is Nothing Then Exit Try
            Dim pntPI As TypeLib.unEdPoint = LoadPnt2D3D(elNode)

            Dim lstKontrolPoints As New List(Of TypeLib.unEdPoint)
            lstKontrolPoints.Add(pntStart)
            lstKontrolPoints.Add(pntPI)
            lstKontrolPoints.Add(pntEnd)

            unEdImportMath.GetPointsOf_SPLINE(lstKontrolPoints, list_of_points)

            If unEdImportMath.PointToPointDistance(pntStart, list_of_points(0)) > 0.001 Then list_of_points.Reverse()

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadCoordGeom_Spiral", ex, "")
        End Try

        Return list_of_points
    End Function
#End Region

#Region "Load Profile"
    ''' <summary>
    ''' Collects the vertical series of one Profile: first every ProfSurf, then every ProfAlign,
    ''' each kept only when it gives at least one point. It returns Nothing when no series has
    ''' points, and LoadAlignments then stores the plain horizontal line.
    ''' </summary>
    Private Function LoadProfile(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef lst_ProfSurf_name As List(Of String), ByRef lst_ProfAlign_name As List(Of String)) As List(Of List(Of TypeLib.unEdPoint))
        Dim lst_of_lst_verticals As List(Of List(Of TypeLib.unEdPoint)) = Nothing
        Try
            Dim lstPart As List(Of TypeLib.unEdPoint) = Nothing
            Dim collNodes As XmlNodeList = root.SelectNodes("ns:ProfSurf", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                For i As Integer = 0 To collNodes.Count - 1
                    lstPart = LoadProfSurf(collNodes.Item(i), nsm)
                    If lstPart IsNot Nothing AndAlso lstPart.Count > 0 Then
                        ' The three lists are created together when the first non-empty series is
                        ' found and then always grow together. Each call starts them afresh, so
                        ' names from an earlier alignment never carry over.
                        If lst_of_lst_verticals Is Nothing Then
                            lst_of_lst_verticals = New List(Of List(Of TypeLib.unEdPoint))
                            lst_ProfSurf_name = New List(Of String)
                            lst_ProfAlign_name = New List(Of String)
                        End If
                        lst_of_lst_verticals.Add(lstPart)
                        lst_ProfSurf_name.Add(GetElementAttributeValue(collNodes.Item(i), "name"))
                        ' An empty placeholder keeps lst_ProfAlign_name the same length as the
                        ' series list, so index j stays valid in both name lists.
                        lst_ProfAlign_name.Add(String.Empty)
                    End If
                Next
            End If

            collNodes = root.SelectNodes("ns:ProfAlign", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                For i As Integer = 0 To collNodes.Count - 1
                    lstPart = LoadProfAlign(collNodes.Item(i), nsm)
                    If lstPart IsNot Nothing AndAlso lstPart.Count > 0 Then
                        If lst_of_lst_verticals Is Nothing Then
                            lst_of_lst_verticals = New List(Of List(Of TypeLib.unEdPoint))
                            lst_ProfSurf_name = New List(Of String)
                            lst_ProfAlign_name = New List(Of String)
                        End If
                        lst_of_lst_verticals.Add(lstPart)
                        ' For ProfAlign entries the surface name is the empty placeholder, the
                        ' mirror image of the ProfSurf case above.
                        lst_ProfSurf_name.Add(String.Empty)
                        lst_ProfAlign_name.Add(GetElementAttributeValue(collNodes.Item(i), "name"))
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadProfile", ex, "")
        End Try

        Return lst_of_lst_verticals
    End Function

    ''' <summary>
    ''' Reads a ProfSurf's PntList2D and moves the first value of each pair into Z, leaves the
    ''' second in X and sets Y to 0. For example, the pair "100 250" in meters becomes X=250, Y=0,
    ''' Z=100. Both values are converted with linearUnit. It returns Nothing when there is no
    ''' PntList2D.
    ''' </summary>
    Private Function LoadProfSurf(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim lstVertical As List(Of TypeLib.unEdPoint) = Nothing
        Try

            Dim elNode As XmlNode = root.SelectSingleNode("ns:PntList2D", nsm)
            If elNode IsNot Nothing Then
                lstVertical = LoadPntList2D(elNode)
                Dim pnt As TypeLib.unEdPoint = Nothing
                ' Each point is read out, changed and written back into the list, so the change is
                ' kept in the list whether unEdPoint is a structure or a class.
                For i As Integer = 0 To lstVertical.Count - 1
                    pnt = lstVertical.Item(i)
                    pnt.Z = pnt.Y
                    pnt.Y = 0
                    lstVertical.Item(i) = pnt
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadProfSurf", ex, "")
        End Try
        Return lstVertical
    End Function

    ''' <summary>
    ''' Builds a series from the PVI and ParaCurve children of a ProfAlign, in document order, each
    ''' read by LoadPnt2D3D, so its first value goes to Y and its second to X. Other children are
    ''' ignored. It returns Nothing when no such child exists.
    ''' </summary>
    Private Function LoadProfAlign(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As List(Of TypeLib.unEdPoint)
        Dim lstVertical As List(Of TypeLib.unEdPoint) = Nothing
        Try
            If root.HasChildNodes Then
                Dim pnt As TypeLib.unEdPoint = Nothing
                For i As Integer = 0 To root.ChildNodes.Count - 1
                    If String.Equals(root.ChildNodes(i).Name, "PVI") OrElse
                       String.Equals(root.ChildNodes(i).Name, "ParaCurve") Then
                        pnt = LoadPnt2D3D(root.ChildNodes(i))
                        If lstVertical Is Nothing Then lstVertical = New List(Of TypeLib.unEdPoint)
                        lstVertical.Add(pnt)
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadProfAlign", ex, "")
        End Try
        Return lstVertical
    End Function
#End Region
#End Region

#Region "LandXML Load PipeNetworks"

#Region "Inner class for PipeNetworks"
    ''' <summary>
    ''' Holds one parsed Struct until its pipes are handled. NaN and empty strings mark values the
    ''' file did not give, and the writers test for them before they fill a column.
    ''' </summary>
    Private Class clsPipeNetworkStruct
        Public name As String
        Public desc As String
        Public elevRim As Double
        Public elevSump As Double
        Public center_point As TypeLib.unEdPoint
        Public struct_shape As String
        Public struct_length As Double
        Public struct_width As Double
        ''' <summary>
        ''' Keyed by the refPipe attribute of each Invert child. It stays Nothing until the first
        ''' Invert is read, so every reader checks for Nothing before it looks a pipe up.
        ''' </summary>
        Public invert_dict As Dictionary(Of String, clsStructInvert)
        Sub New()
            name = String.Empty
            desc = String.Empty
            elevRim = Double.NaN
            elevSump = Double.NaN
            center_point = Nothing
            struct_shape = String.Empty
            struct_length = Double.NaN
            struct_width = Double.NaN
            invert_dict = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' One Invert of a structure: the elevation in meters where a pipe meets the structure, the
    ''' flow direction text and the name of that pipe.
    ''' </summary>
    Private Class clsStructInvert
        Public elev As Double
        Public flowDir As String
        Public refPipe As String
        Sub New()
            elev = Double.NaN
            flowDir = String.Empty
            refPipe = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Holds one parsed Pipe. refStart and refEnd name the structures at its ends. width_top is
    ''' filled only for channels. NaN means that a value was not given.
    ''' </summary>
    Private Class clsPipeNetworkPipe
        Public name As String
        Public refStart As String
        Public refEnd As String
        Public desc As String
        Public length As Double
        Public slope As Double
        Public pipe_shape As String
        Public height As Double
        Public width As Double
        Public width_top As Double
        Public material As String
        Sub New()
            name = String.Empty
            refStart = String.Empty
            refEnd = String.Empty
            desc = String.Empty
            length = Double.NaN
            slope = Double.NaN
            pipe_shape = String.Empty
            height = Double.NaN
            width = Double.NaN
            width_top = Double.NaN
            material = String.Empty
        End Sub
    End Class
#End Region

#Region "external class for Obvebex4 build of PipeNetworks"
    ''' <summary>
    ''' Writes one PipeNetwork into the existing tables k_uzel (structures) and k_usek (pipes), and
    ''' adds one row for the network to c_oblast. Structures are handled first and collected by
    ''' name, because a pipe's geometry and its invert elevations come from its start and end
    ''' structures. Both counters are ByRef, so the indexes continue across networks.
    ''' </summary>
    Private Sub LoadPipeNetworks_FillObvebex4Tables(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef struct_counter As Integer, ByRef pipe_counter As Integer)
        Try
            Dim strPipeNetwork_name As String = GetElementAttributeValue(root, "name")
            Dim strPipeNetwork_type As String = GetElementAttributeValue(root, "pipeNetType")
            Dim strPipeNetwork_alignmentRef As String = GetElementAttributeValue(root, "alignmentRef")

            Dim dict_of_structures As New Dictionary(Of String, clsPipeNetworkStruct)
            Dim tableStruct As TypeLib.IFeatureTable = unEdService.Table("k_uzel")
            Dim tablePipe As TypeLib.IFeatureTable = unEdService.Table("k_usek")

            Dim tableArea As TypeLib.IFeatureTable = unEdService.Table("c_oblast")
            Dim intArea As Integer = 0
            ' The new area value is one more than the hodnota of the table's last row, or 1 when
            ' the table is empty or that value is below 1. For example, a last row holding 4 gives
            ' 5, and one holding 0 gives 1. Every structure and pipe of this network is tagged
            ' with that value.
            If tableArea.RowCount > 0 Then
                intArea = Convert.ToInt32(tableArea.DataTable.Rows(tableArea.RowCount - 1)("hodnota"))
                If intArea < 1 Then
                    intArea = 1
                Else
                    intArea += 1
                End If
            Else
                intArea = 1
            End If
            Dim dict_radku As New Dictionary(Of String, Object)
            dict_radku.Add("hodnota", intArea)
            dict_radku.Add("nazev", strPipeNetwork_name)
            tableArea.RowAdd(dict_radku)

            Dim collNodes As System.Xml.XmlNodeList = root.SelectNodes("ns:Structs/ns:Struct", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                Dim struct_info As clsPipeNetworkStruct = Nothing
                For i As Integer = 0 To collNodes.Count - 1
                    struct_info = LoadPipeNetworkStruct(collNodes.Item(i), nsm)
                    If struct_info IsNot Nothing Then
                        ' Structure names have to be unique within one network. A repeated name
                        ' makes Add throw, and the outer Catch then ends this network, pipes
                        ' included. Only named structures are returned by LoadPipeNetworkStruct,
                        ' so the key is never empty.
                        dict_of_structures.Add(struct_info.name, struct_info)

                        Dim lstVertexes As New List(Of TypeLib.unEdPoint)
                        lstVertexes.Add(struct_info.center_point)
                        Dim bpGraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.Point, lstVertexes)
                        Dim bpGraphicObjectStyle As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.Point)
                        ' The structure's name becomes the feature's name and struct_counter its
                        ' index, so the pipe connections further down can refer to the structure
                        ' by name.
                        Dim objNewFeature As TypeLib.IFeature = objFactory.GetNewFeature(bpGraphicObject, struct_counter, struct_info.name)
                        objNewFeature.Style = bpGraphicObjectStyle

                        tableStruct.FeatureAdd(objNewFeature)

                        If objNewFeature IsNot Nothing Then

                            Dim ro As DataRow = objNewFeature.DataRow
                            ' Every imported structure gets SubType 100.
                            objNewFeature.SubType = 100

                            If Not Double.IsNaN(struct_info.elevRim) Then ro.Item("teren") = struct_info.elevRim
                            If Not Double.IsNaN(struct_info.elevSump) Then ro.Item("dno") = struct_info.elevSump
                            ' Only "circ" gives code 1. A rectangular structure, and one with no
                            ' shape element at all, both get code 2.
                            If struct_info.struct_shape.Length > 0 AndAlso struct_info.struct_shape = "circ" Then
                                ro.Item("c_tvar") = 1 'circle
                            Else
                                ro.Item("c_tvar") = 2 'rectangle
                            End If
                            If Not Double.IsNaN(struct_info.struct_length) Then ro.Item("delka") = struct_info.struct_length
                            If Not Double.IsNaN(struct_info.struct_width) Then ro.Item("sirka") = struct_info.struct_width

                            ' Network type codes: "sanitary" is 1, "storm" is 2, and any other or
                            ' missing pipeNetType is 3. The pipe loop below uses the same mapping.
                            Select Case strPipeNetwork_type
                                Case "sanitary"
                                    ro.Item("c_system_odvodneni") = 1
                                Case "storm"
                                    ro.Item("c_system_odvodneni") = 2
                                Case Else
                                    ro.Item("c_system_odvodneni") = 3
                            End Select
                            ro.Item("c_oblast") = intArea
                            ' Descriptions longer than 250 characters are cut to their first 250
                            ' before they go into poznamka; shorter ones are stored whole.
                            If struct_info.desc.Length > 0 Then
                                If struct_info.desc.Length > 250 Then
                                    ro.Item("poznamka") = struct_info.desc.Substring(0, 250)
                                Else
                                    ro.Item("poznamka") = struct_info.desc
                                End If
                            End If
                            ro.Item("DATUM") = System.DateTime.Now
                        End If

                        struct_counter += 1
                    End If
                Next
            End If

            ' A pipe becomes a feature only when both refStart and refEnd name structures of this
            ' same network. Otherwise it is skipped and pipe_counter does not move.
            collNodes = root.SelectNodes("ns:Pipes/ns:Pipe", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                Dim pipe_info As clsPipeNetworkPipe = Nothing
                For i As Integer = 0 To collNodes.Count - 1
                    pipe_info = LoadPipeNetworkPipe(collNodes.Item(i), nsm)
                    If pipe_info IsNot Nothing Then

                        Dim lstVertexes As New List(Of TypeLib.unEdPoint)
                        If pipe_info.refStart.Length > 0 AndAlso dict_of_structures.ContainsKey(pipe_info.refStart) Then
                            ' New copies of the structures' centre points are made, so the pipe's
                            ' vertices are separate point objects from the ones already used by
                            ' the structure features.
                            lstVertexes.Add(New TypeLib.unEdPoint(dict_of_structures(pipe_info.refStart).center_point))
                            If pipe_info.refEnd.Length > 0 AndAlso dict_of_structures.ContainsKey(pipe_info.refEnd) Then
                                lstVertexes.Add(New TypeLib.unEdPoint(dict_of_structures(pipe_info.refEnd).center_point))
                                Dim bpGraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt, lstVertexes)
                                Dim bpGraphicObjectStyle As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)
                                Dim objNewFeature As TypeLib.IFeature = objFactory.GetNewFeature(bpGraphicObject, pipe_counter, pipe_info.name)
                                objNewFeature.Style = bpGraphicObjectStyle

                                tablePipe.FeatureAdd(objNewFeature)

                                If objNewFeature IsNot Nothing Then

                                    Dim ro As DataRow = objNewFeature.DataRow

                                    ' Length and slope are stored as LoadPipeNetworkPipe left
                                    ' them: length in meters, slope as read.
                                    If Not Double.IsNaN(pipe_info.length) Then objNewFeature.DataRow.Item("delka") = pipe_info.length
                                    If Not Double.IsNaN(pipe_info.slope) Then objNewFeature.DataRow.Item("sklon") = pipe_info.slope
                                    ' vtok comes from the start structure's Invert whose refPipe
                                    ' equals this pipe's name, and vytok comes from the end
                                    ' structure's. A value is written only when such an Invert
                                    ' exists and has a parsed elevation.
                                    If dict_of_structures(pipe_info.refStart).invert_dict IsNot Nothing AndAlso
                                        dict_of_structures(pipe_info.refStart).invert_dict.ContainsKey(pipe_info.name) AndAlso
                                        Not Double.IsNaN(dict_of_structures(pipe_info.refStart).invert_dict(pipe_info.name).elev) Then
                                        ro.Item("vtok") = dict_of_structures(pipe_info.refStart).invert_dict(pipe_info.name).elev
                                    End If
                                    If dict_of_structures(pipe_info.refEnd).invert_dict IsNot Nothing AndAlso
                                        dict_of_structures(pipe_info.refEnd).invert_dict.ContainsKey(pipe_info.name) AndAlso
                                        Not Double.IsNaN(dict_of_structures(pipe_info.refEnd).invert_dict(pipe_info.name).elev) Then
                                        ro.Item("vytok") = dict_of_structures(pipe_info.refEnd).invert_dict(pipe_info.name).elev
                                    End If

                                    ' Shape codes: circle gives 1, egg and ellipse give 2, rect
                                    ' gives 4. Channel, and every other or missing shape, gives
                                    ' -1.
                                    Select Case pipe_info.pipe_shape
                                        Case "circle"
                                            ro.Item("c_profil_typ") = 1
                                        Case "egg", "ellipse"
                                            ro.Item("c_profil_typ") = 2
                                        Case "rect"
                                            ro.Item("c_profil_typ") = 4
                                        Case "channel"
                                            ro.Item("c_profil_typ") = -1 'missing value
                                        Case Else
                                            ro.Item("c_profil_typ") = -1 'missing value
                                    End Select
                                    If Not Double.IsNaN(pipe_info.width) Then ro.Item("sirka") = pipe_info.width
                                    If Not Double.IsNaN(pipe_info.height) Then ro.Item("vyska") = pipe_info.height
                                    If pipe_info.material.Length > 0 Then ro.Item("c_material") = pipe_info.material

                                    Select Case strPipeNetwork_type
                                        Case "sanitary"
                                            ro.Item("c_system_odvodneni") = 1
                                        Case "storm"
                                            ro.Item("c_system_odvodneni") = 2
                                        Case Else
                                            ro.Item("c_system_odvodneni") = 3
                                    End Select
                                    If strPipeNetwork_alignmentRef.Length > 0 Then ro.Item("c_stoka") = strPipeNetwork_alignmentRef
                                    ro.Item("c_oblast") = intArea
                                    If pipe_info.desc.Length > 0 Then
                                        If pipe_info.desc.Length > 250 Then
                                            ro.Item("poznamka") = pipe_info.desc.Substring(0, 250)
                                        Else
                                            ro.Item("poznamka") = pipe_info.desc
                                        End If
                                    End If
                                    ' The connections name the start and end structures by their
                                    ' feature names in k_uzel, which are the structure names given
                                    ' at feature creation above.
                                    objNewFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", pipe_info.refStart)
                                    objNewFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", pipe_info.refEnd)
                                    ro.Item("DATUM") = System.DateTime.Now
                                End If

                                pipe_counter += 1
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadPipeNetworks", ex, "")
        End Try
    End Sub
#End Region

#Region "Load PipeNetworks"
    ''' <summary>
    ''' Builds a separate structure table and pipe table with descriptive column names, as opposed
    ''' to filling the shared tables. It reads every Struct and Pipe into dictionaries first and
    ''' only then creates features, so a pipe can refer to a structure that appears anywhere in the
    ''' network. Pipes are written only when at least one structure exists and both of the pipe's
    ''' ends are known.
    ''' </summary>
    Private Sub LoadPipeNetworks_GetTables(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef struct_counter As Integer, ByRef objTablePipeNetworkStructs As TypeLib.IFeatureTable, ByRef pipe_counter As Integer, ByRef objTablePipeNetworkPipes As TypeLib.IFeatureTable)
        Try
            Dim strPipeNetwork_name As String = GetElementAttributeValue(root, "name")
            Dim strPipeNetwork_type As String = GetElementAttributeValue(root, "pipeNetType")

            Dim dict_of_structures As New Dictionary(Of String, clsPipeNetworkStruct)
            Dim dict_of_pipes As New Dictionary(Of String, clsPipeNetworkPipe)

            Dim collNodes As System.Xml.XmlNodeList = root.SelectNodes("ns:Structs/ns:Struct", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                Dim struct_info As clsPipeNetworkStruct = Nothing
                For i As Integer = 0 To collNodes.Count - 1
                    struct_info = LoadPipeNetworkStruct(collNodes.Item(i), nsm)
                    If struct_info IsNot Nothing Then
                        dict_of_structures.Add(struct_info.name, struct_info)
                    End If
                Next
            End If

            collNodes = root.SelectNodes("ns:Pipes/ns:Pipe", nsm)
            If collNodes IsNot Nothing AndAlso collNodes.Count > 0 Then
                Dim pipe_info As clsPipeNetworkPipe = Nothing
                For i As Integer = 0 To collNodes.Count - 1
                    pipe_info = LoadPipeNetworkPipe(collNodes.Item(i), nsm)
                    If pipe_info IsNot Nothing Then
                        ' Pipe names have to be unique within the network. A repeat makes Add
                        ' throw, and the Catch then ends this call before any feature is written.
                        dict_of_pipes.Add(pipe_info.name, pipe_info)
                    End If
                Next
            End If

            If dict_of_structures IsNot Nothing AndAlso dict_of_structures.Count > 0 Then
                Dim objNewFeature As TypeLib.IFeature = Nothing

                Dim lstGeom As List(Of TypeLib.unEdPoint) = Nothing

                For Each kvp As KeyValuePair(Of String, clsPipeNetworkStruct) In dict_of_structures
                    lstGeom = New List(Of TypeLib.unEdPoint)
                    lstGeom.Add(kvp.Value.center_point)
                    objNewFeature = CreateNewFeature(struct_counter, TypeLib.enumGraphicObjectType.Point, lstGeom)
                    objTablePipeNetworkStructs.FeatureAdd(objNewFeature)

                    ' The name column is always set, because LoadPipeNetworkStruct returns only
                    ' named structures; every other column is set only when its value is present.
                    With kvp.Value
                        objNewFeature.DataRow("Struct_name") = .name
                        If .struct_shape.Length > 0 Then objNewFeature.DataRow("Struct_shape") = .struct_shape
                        If Not Double.IsNaN(.struct_length) Then objNewFeature.DataRow("Struct_length") = .struct_length
                        If Not Double.IsNaN(.struct_width) Then objNewFeature.DataRow("Struct_width") = .struct_width
                        If Not Double.IsNaN(.elevRim) Then objNewFeature.DataRow("Struct_elevRim") = .elevRim
                        If Not Double.IsNaN(.elevSump) Then objNewFeature.DataRow("Struct_elevSump") = .elevSump
                        If .desc.Length > 0 Then
                            If .desc.Length > 250 Then
                                objNewFeature.DataRow("Struct_desc") = .desc.Substring(0, 250)
                            Else
                                objNewFeature.DataRow("Struct_desc") = .desc
                            End If
                        End If
                        If strPipeNetwork_name.Length > 0 Then objNewFeature.DataRow("PipeNetwork_name") = strPipeNetwork_name
                        If strPipeNetwork_type.Length > 0 Then objNewFeature.DataRow("PipeNetwork_type") = strPipeNetwork_type
                    End With

                    struct_counter += 1
                Next

                If dict_of_pipes IsNot Nothing AndAlso dict_of_pipes.Count > 0 Then
                    Dim v1 As TypeLib.unEdPoint = Nothing
                    Dim v2 As TypeLib.unEdPoint = Nothing
                    ' A pipe whose refStart or refEnd does not name a collected structure is
                    ' skipped without advancing pipe_counter.
                    For Each kvp As KeyValuePair(Of String, clsPipeNetworkPipe) In dict_of_pipes
                        If dict_of_structures.ContainsKey(kvp.Value.refStart) Then
                            v1 = New TypeLib.unEdPoint(dict_of_structures(kvp.Value.refStart).center_point)
                            If dict_of_structures.ContainsKey(kvp.Value.refEnd) Then
                                v2 = New TypeLib.unEdPoint(dict_of_structures(kvp.Value.refEnd).center_point)
                                lstGeom = New List(Of TypeLib.unEdPoint)
                                lstGeom.Add(v1)
                                lstGeom.Add(v2)
                                objNewFeature = CreateNewFeature(pipe_counter, TypeLib.enumGraphicObjectType.UsekObjekt, lstGeom)
                                objTablePipeNetworkPipes.FeatureAdd(objNewFeature)

                                With kvp.Value
                                    objNewFeature.DataRow("Pipe_name") = .name
                                    If .refStart.Length > 0 Then objNewFeature.DataRow("Struct_refStart") = .refStart
                                    If .refEnd.Length > 0 Then objNewFeature.DataRow("Struct_refEnd") = .refEnd
                                    If Not Double.IsNaN(.length) Then objNewFeature.DataRow("Pipe_length") = .length
                                    If Not Double.IsNaN(.slope) Then objNewFeature.DataRow("Pipe_slope") = .slope
                                    ' Unlike the structure description, Pipe_desc is always
                                    ' written, as empty text when the pipe has no desc. Text
                                    ' longer than 250 characters is cut to 250.
                                    If .desc.Length > 250 Then
                                        objNewFeature.DataRow("Pipe_desc") = .desc.Substring(0, 250)
                                    Else
                                        objNewFeature.DataRow("Pipe_desc") = .desc
                                    End If
                                    ' kvp.Key is the pipe name, so the invert lookup matches
                                    ' Inverts whose refPipe names this pipe: at the start
                                    ' structure for the inlet and at the end structure for the
                                    ' outlet.
                                    If dict_of_structures(kvp.Value.refStart).invert_dict IsNot Nothing AndAlso
                                        dict_of_structures(kvp.Value.refStart).invert_dict.ContainsKey(kvp.Key) AndAlso
                                        Not Double.IsNaN(dict_of_structures(kvp.Value.refStart).invert_dict(kvp.Key).elev) Then
                                        objNewFeature.DataRow("Pipe_invert_in") = dict_of_structures(kvp.Value.refStart).invert_dict(kvp.Key).elev
                                    End If
                                    If dict_of_structures(kvp.Value.refEnd).invert_dict IsNot Nothing AndAlso
                                        dict_of_structures(kvp.Value.refEnd).invert_dict.ContainsKey(kvp.Key) AndAlso
                                        Not Double.IsNaN(dict_of_structures(kvp.Value.refEnd).invert_dict(kvp.Key).elev) Then
                                        objNewFeature.DataRow("Pipe_invert_out") = dict_of_structures(kvp.Value.refEnd).invert_dict(kvp.Key).elev
                                    End If
                                    If .pipe_shape.Length > 0 Then objNewFeature.DataRow("Pipe_shape") = .pipe_shape
                                    If Not Double.IsNaN(.width) Then objNewFeature.DataRow("Pipe_width") = .width
                                    If Not Double.IsNaN(.height) Then objNewFeature.DataRow("Pipe_height") = .height
                                    If .material.Length > 0 Then objNewFeature.DataRow("Pipe_material") = .material
                                    If strPipeNetwork_name.Length > 0 Then objNewFeature.DataRow("PipeNetwork_name") = strPipeNetwork_name
                                    If strPipeNetwork_type.Length > 0 Then objNewFeature.DataRow("PipeNetwork_type") = strPipeNetwork_type
                                End With

                                pipe_counter += 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadPipeNetworks_GetTables", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Parses one Struct into clsPipeNetworkStruct. It returns Nothing when the structure has no
    ''' name attribute, and also after any exception, so callers skip it. Elevations and invert
    ''' elevations are converted with linearUnit, while structure sizes use diameterUnit.
    ''' </summary>
    Private Function LoadPipeNetworkStruct(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As clsPipeNetworkStruct
        Try
            Dim struct_info As clsPipeNetworkStruct = Nothing
            Dim strValue As String = GetElementAttributeValue(root, "name")
            If strValue.Length > 0 Then
                Dim dblValue As Double = 0
                struct_info = New clsPipeNetworkStruct
                struct_info.name = strValue
                strValue = GetElementAttributeValue(root, "desc")
                If strValue.Length > 0 Then
                    struct_info.desc = strValue
                End If

                strValue = GetElementAttributeValue(root, "elevSump")
                ' A value that does not parse leaves the field at NaN, so the writers treat it as
                ' not given.
                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then struct_info.elevSump = GetUnitValueInMeters(dblValue, linearUnit)
                strValue = GetElementAttributeValue(root, "elevRim")
                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then struct_info.elevRim = GetUnitValueInMeters(dblValue, linearUnit)

                ' Children are handled in document order. A later CircStruct or RectStruct
                ' overwrites the shape and sizes that an earlier one set.
                If root.HasChildNodes Then
                    For i As Integer = 0 To root.ChildNodes.Count - 1
                        Select Case root.ChildNodes(i).Name
                            Case "Center"
                                struct_info.center_point = LoadPnt2D3D(root.ChildNodes(i))
                            Case "CircStruct"
                                struct_info.struct_shape = "circ"
                                ' A circular structure stores its diameter as both length and
                                ' width. For example, diameter 1200 with diameterUnit millimeter
                                ' gives 1.2 m for each.
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "diameter")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then
                                    struct_info.struct_length = GetUnitValueInMeters(dblValue, diameterUnit)
                                    struct_info.struct_width = struct_info.struct_length
                                End If
                            Case "RectStruct"
                                struct_info.struct_shape = "rect"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "length")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then struct_info.struct_length = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "width")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then struct_info.struct_width = GetUnitValueInMeters(dblValue, diameterUnit)
                            Case "InletStruct"
                            Case "OutletStruct"
                            Case "Connection"
                            Case "Invert"
                                ' A new invert starts with NaN elevation and empty text, so
                                ' attributes that are missing or unparsable stay marked as not
                                ' given.
                                Dim OneInvert As New clsStructInvert
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "elev")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then OneInvert.elev = GetUnitValueInMeters(dblValue, linearUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "flowDir")
                                If strValue.Length > 0 Then OneInvert.flowDir = strValue
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "refPipe")
                                If strValue.Length > 0 Then OneInvert.refPipe = strValue


                                If struct_info.invert_dict Is Nothing Then struct_info.invert_dict = New Dictionary(Of String, clsStructInvert)
                                ' Each pipe can have only one Invert per structure. A second one
                                ' is logged with the structure and pipe names, and the first one
                                ' is kept. An Invert without refPipe is stored under the empty
                                ' key.
                                If struct_info.invert_dict.ContainsKey(OneInvert.refPipe) Then
                                    GlobalWriteError("unEdImportLandXML:LoadPipeNetworkStruct", Nothing, String.Format("Structure '{0}': multiple invert reference to pipe '{1}'", struct_info.name, OneInvert.refPipe))
                                Else
                                    struct_info.invert_dict.Add(OneInvert.refPipe, OneInvert)
                                End If
                            Case "StructFlow"
                            Case Else
                                'do nothing
                        End Select
                    Next
                End If
            End If
            Return struct_info
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadPipeNetworkStruct", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses one Pipe into clsPipeNetworkPipe. It returns Nothing without a name attribute or
    ''' after any exception. Length uses linearUnit, and every cross-section size uses diameterUnit.
    ''' </summary>
    Private Function LoadPipeNetworkPipe(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager) As clsPipeNetworkPipe
        Try
            Dim pipe_info As clsPipeNetworkPipe = Nothing
            Dim strValue As String = GetElementAttributeValue(root, "name")
            If strValue.Length > 0 Then
                Dim dblValue As Double = 0
                pipe_info = New clsPipeNetworkPipe
                pipe_info.name = strValue
                strValue = GetElementAttributeValue(root, "refStart")
                If strValue.Length > 0 Then
                    pipe_info.refStart = strValue
                End If
                strValue = GetElementAttributeValue(root, "refEnd")
                If strValue.Length > 0 Then
                    pipe_info.refEnd = strValue
                End If
                strValue = GetElementAttributeValue(root, "desc")
                If strValue.Length > 0 Then
                    pipe_info.desc = strValue
                End If
                strValue = GetElementAttributeValue(root, "length")
                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.length = GetUnitValueInMeters(dblValue, linearUnit)
                strValue = GetElementAttributeValue(root, "slope")
                ' Slope is stored as parsed, with no unit conversion, since it is not a length.
                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.slope = dblValue

                If root.HasChildNodes Then
                    For i As Integer = 0 To root.ChildNodes.Count - 1
                        Select Case root.ChildNodes(i).Name
                            ' Each shape child sets pipe_shape and its sizes. A circular pipe's
                            ' diameter fills both height and width, so 300 with diameterUnit
                            ' millimeter gives 0.3 m for each. Egg and elliptic pipes take their
                            ' width from span.
                            Case "CircPipe"
                                pipe_info.pipe_shape = "circle"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "diameter")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then
                                    pipe_info.height = GetUnitValueInMeters(dblValue, diameterUnit)
                                    pipe_info.width = pipe_info.height
                                End If
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "material")
                                If strValue.Length > 0 Then pipe_info.material = strValue
                            Case "EggPipe"
                                pipe_info.pipe_shape = "egg"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "height")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.height = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "span")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.width = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "material")
                                If strValue.Length > 0 Then pipe_info.material = strValue
                            Case "ElliPipe"
                                pipe_info.pipe_shape = "ellipse"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "height")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.height = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "span")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.width = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "material")
                                If strValue.Length > 0 Then pipe_info.material = strValue
                            Case "RectPipe"
                                pipe_info.pipe_shape = "rect"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "height")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.height = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "width")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.width = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "material")
                                If strValue.Length > 0 Then pipe_info.material = strValue
                            ' For a channel, width holds the bottom width and width_top holds the
                            ' top width, both in meters.
                            Case "Channel"
                                pipe_info.pipe_shape = "channel"
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "height")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.height = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "widthBottom")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.width = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "widthTop")
                                If Double.TryParse(unEdImportMain.StringToNumber(strValue), dblValue) Then pipe_info.width_top = GetUnitValueInMeters(dblValue, diameterUnit)
                                strValue = GetElementAttributeValue(root.ChildNodes(i), "material")
                                If strValue.Length > 0 Then pipe_info.material = strValue
                            Case "PipeFlow"
                        End Select
                    Next
                End If
            End If
            Return pipe_info
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadPipeNetworkPipe", ex, "")
        End Try
        Return Nothing
    End Function

#End Region

#End Region

#Region "LandXML Load Parcels"
    ''' <summary>
    ''' Makes one polygon feature from a Parcel's CoordGeom, using the same joining of segments as
    ''' alignments. The name goes into Parcel_name and the area attribute, when it parses, into
    ''' area. The counter advances only when a feature is created.
    ''' </summary>
    Private Sub LoadParcels(ByVal root As XmlNode, ByVal nsm As XmlNamespaceManager, ByRef counter As Integer, ByRef objTableParcels As TypeLib.IFeatureTable)
        Try
            Dim elNode As XmlNode = root.SelectSingleNode("ns:CoordGeom", nsm)
            If elNode Is Nothing Then Exit Try
            Dim list_of_points As List(Of TypeLib.unEdPoint) = LoadCoordGeom(elNode, nsm)
            ' A polygon needs at least three points, so a parcel whose geometry gives two or fewer
            ' is skipped.
            If list_of_points Is Nothing OrElse list_of_points.Count <= 2 Then Exit Try
            Dim objNewFeature As sellaTia.TypeLib.IFeature = CreateNewFeature(counter, TypeLib.enumGraphicObjectType.enumPolygon, list_of_points)
            objTableParcels.FeatureAdd(objNewFeature)
            Dim strValue As String = GetElementAttributeValue(root, "name")
            If strValue.Length > 0 Then objNewFeature.DataRow("Parcel_name") = strValue
            strValue = GetElementAttributeValue(root, "area")
            If strValue.Length > 0 Then
                Dim dblValue As Double = 0.0
                ' Unlike the pipe values, area is parsed directly with Double.TryParse and is not
                ' converted by any unit.
                If Double.TryParse(strValue, dblValue) Then objNewFeature.DataRow("area") = dblValue
            End If

            counter += 1

        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:LoadParcels", ex, "")
        End Try
    End Sub
#End Region

#Region "Load Elements of LandXML"

    ''' <summary>
    ''' Parses one point element whose text holds two or three numbers. The first value is stored in
    ''' Y and the second in X, following LandXML's northing-easting order. Every value is converted
    ''' with linearUnit; for example, "100 200" in feet gives Y=30.48 and X=60.96. Fewer than two
    ''' numbers throws, and the caller's Catch handles it.
    ''' </summary>
    Private Function LoadPnt2D3D(ByVal root As XmlNode) As TypeLib.unEdPoint
        ' Spaces, tabs and line breaks all separate values.
        Dim strNumbers() As String = root.InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim objPnt As New TypeLib.unEdPoint
        objPnt.Y = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(0), 0), linearUnit)
        objPnt.X = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(1), 0), linearUnit)
        ' A third value is read only when the text holds exactly three numbers; otherwise Z keeps
        ' the value a new point starts with.
        If strNumbers.Length = 3 Then objPnt.Z = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(2), 0), linearUnit)

        Return objPnt
    End Function

    ''' <summary>
    ''' Reads consecutive pairs as points, the first of each pair in Y and the second in X, both
    ''' converted with linearUnit. For example, "1 2 3 4" gives (Y=1, X=2) and (Y=3, X=4). An odd
    ''' count of numbers makes the last step throw, and the caller's Catch handles it.
    ''' </summary>
    Private Function LoadPntList2D(ByVal root As XmlNode) As List(Of TypeLib.unEdPoint)
        Dim strNumbers() As String = root.InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim objPnt As TypeLib.unEdPoint = Nothing
        Dim lstPoints As New List(Of TypeLib.unEdPoint)

        For i As Integer = 0 To strNumbers.Length - 1 Step 2
            objPnt = New TypeLib.unEdPoint
            objPnt.Y = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(i), 0), linearUnit)
            objPnt.X = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(i + 1), 0), linearUnit)
            lstPoints.Add(objPnt)
        Next
        Return lstPoints
    End Function

    ''' <summary>
    ''' The same as LoadPntList2D, but with triples, the third value going to Z. A count of numbers
    ''' that is not a multiple of three throws on the last step.
    ''' </summary>
    Private Function LoadPntList3D(ByVal root As XmlNode) As List(Of TypeLib.unEdPoint)
        Dim strNumbers() As String = root.InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim objPnt As TypeLib.unEdPoint = Nothing
        Dim lstPoints As New List(Of TypeLib.unEdPoint)

        For i As Integer = 0 To strNumbers.Length - 1 Step 3
            objPnt = New TypeLib.unEdPoint
            objPnt.Y = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(i), 0), linearUnit)
            objPnt.X = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(i + 1), 0), linearUnit)
            objPnt.Z = GetUnitValueInMeters(unEdImportMain.StringToDouble(strNumbers(i + 2), 0), linearUnit)
            lstPoints.Add(objPnt)
        Next
        Return lstPoints
    End Function

#End Region

#Region "Get values from xmlnode"

    ''' <summary>
    ''' Returns True only when the node exists and carries the named attribute. For node kinds that
    ''' have no attributes, Attributes is Nothing; the resulting exception is logged and False is
    ''' returned.
    ''' </summary>
    Friend Function ElementContainsAttribute(ByVal root As XmlNode, ByVal strAttributeName As String) As Boolean
        Try
            If root IsNot Nothing AndAlso
            root.Attributes.Count > 0 AndAlso
            root.Attributes(strAttributeName) IsNot Nothing Then
                Return True
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:ElementContainsAttribute", ex, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the attribute's text, or an empty string when the node or the attribute is missing.
    ''' Callers test Length &gt; 0, so an attribute that is present but empty is treated the same as
    ''' an absent one.
    ''' </summary>
    Friend Function GetElementAttributeValue(ByVal root As XmlNode, ByVal strAttributeName As String) As String

        Try
            If root IsNot Nothing AndAlso root.Attributes.Count > 0 Then
                Dim attr As XmlAttribute = root.Attributes(strAttributeName)
                If attr IsNot Nothing Then Return attr.Value
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportLandXML:GetElementAttributeValue", ex, "")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Converts a value read in the given unit to meters. For example, 10 ft gives 3.048, 2 in
    ''' gives 2 * 25.4 / 1000 = 0.0508, and 250 mm gives 0.25. Meters, and any unit without a
    ''' branch, are returned unchanged.
    ''' </summary>
    Private Function GetUnitValueInMeters(ByVal dblVal As Double, ByVal unit As enumUnit) As Double
        Select Case unit
            Case enumUnit.Imperial_foot
                Return dblVal * foot_to_meter
            Case enumUnit.Imperial_usSurveyFoot
                Return dblVal * us_survey_foot_to_meter
            Case enumUnit.Imperial_mile
                Return dblVal * mile_to_meter
            Case enumUnit.Metric_centimeter
                Return dblVal / 100
            Case enumUnit.Metric_kilometer
                Return dblVal * 1000
            Case enumUnit.Imperial_inch
                Return dblVal * inch_to_milimeter / 1000
            Case enumUnit.Metric_meter
                Return dblVal
            Case enumUnit.Metric_millimeter
                Return dblVal / 1000
            Case Else
                Return dblVal
        End Select
    End Function
#End Region

#Region "other Help functions"

    ''' <summary>
    ''' Builds a feature of the given graphic type from the vertex list and gives it the default
    ''' style for that type. The feature's index is the counter value and its name is that value
    ''' plus one as text, so index 0 is named "1". Callers add the feature to a table themselves.
    ''' </summary>
    Private Function CreateNewFeature(ByVal index As Integer, ByVal GraphicObjectType As TypeLib.enumGraphicObjectType, ByRef vertexes As List(Of TypeLib.unEdPoint)) As TypeLib.IFeature
        Dim bpGraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(GraphicObjectType, vertexes)
        Dim bpGraphicObjectStyle As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(GraphicObjectType)

        Dim objNewFeature As TypeLib.IFeature = objFactory.GetNewFeature(bpGraphicObject, index, (index + 1).ToString)
        objNewFeature.Style = bpGraphicObjectStyle

        Return objNewFeature
    End Function

#End Region

End Module
