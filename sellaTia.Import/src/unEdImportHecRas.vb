' Imports a river network from a project file and the plan and geometry text files it names,
' turning junctions, reaches, cross sections and bridges into features of the stycnik, usek_toku,
' profil, segment_toku and most tables. OpenHecRasPrjFile reads the units and the current plan,
' the plan file names the geometry file, and OpenHecRasGeometryFile parses that file block by
' block into the private structures below. Each block reader shares one line index passed ByRef
' and leaves it on the last line it consumed. When the geometry is only a schematic, all XY
' coordinates are rescaled from the reach and cross-section lengths before anything is written.
' Features are then created reach by reach in a fixed order, and at the end usek_toku_id values
' and profil connections are switched to the reach's final ID.
Imports sellaTia.TypeLib

Friend Module unEdImportHecRas ' HEC-RAS

#Region "STRUCTURES"

    ''' <summary>
    ''' One pair of reaches meeting at a junction, from the upstream reach to the downstream reach,
    ''' with the junction length that ReadHecRasGeometry_Junction assigns to that pair;
    ''' GetNextIndexOfReachByJunction follows these pairs when it walks the network downstream to
    ''' estimate the schematic scale.
    ''' </summary>
    Private Structure structJunctionLength
        Dim From_RiverName As String
        Dim From_ReachName As String
        Dim To_RiverName As String
        Dim To_ReachName As String
        Dim JunctionLength As Single
    End Structure

    ''' <summary>
    ''' Location stays Nothing when the block has no 'Junct X Y &amp; Text X Y=' line;
    ''' RecomputeXYCoordinatesFromSchemaToRealWorld substitutes a new point before scaling, but on a
    ''' real-world geometry the Nothing is passed on to AddJointFeature as it is. ListOfLengths
    ''' stays empty unless the junction has exactly one upstream or exactly one downstream reach.
    ''' </summary>
    Private Structure structJunction
        Dim Name As String
        Dim Description As String
        Dim Location As unEdPoint
        Dim ListOfLengths As List(Of structJunctionLength)
    End Structure

    ''' <summary>
    ''' ListOfReachPoints is edited in place after parsing:
    ''' ProcessCutAndElevationLinesOfCrossSection updates or inserts vertices where cross sections
    ''' cross the reach, so segments can later be cut exactly at thalweg points. ListOfCrossSections
    ''' is held highest milage first once ReadHecRasGeometry_Reach has sorted it.
    ''' </summary>
    Private Structure structReach
        Dim RiverName As String
        Dim ReachName As String
        Dim ListOfReachPoints As List(Of unEdPoint)
        Dim ListOfCrossSections As List(Of structCrosSection)
        Dim ListOfBridges As List(Of structBridge)
    End Structure

    ''' <summary>
    ''' Downstream lengths, stations, elevations and bank stations are converted to meters at parse
    ''' time whenever English units are set, while cut-line XY is converted only for a real-world
    ''' geometry, since schematic XY is rescaled later. Milage is kept exactly as read because it
    ''' goes into IDs and the staniceni attribute.
    ''' </summary>
    Private Structure structCrosSection
        Dim Milage As Single
        Dim Description As String
        Dim DwnstrReachLength_Center As Single
        Dim DwnstrReachLength_LOB As Single
        Dim DwnstrReachLength_ROB As Single
        Dim ListOfXSCutLinePoint As List(Of unEdPoint)
        Dim ListOfXSElevLinePoint As List(Of PointSingle)
        Dim ListOfElevRough As List(Of PointSingle)
        Dim ListOfElevIneffective As List(Of PointSingle)
        Dim BankStations_LOB As Single
        Dim BankStations_ROB As Single
        ''' <summary>
        ''' LeftLevee and RightLevee stay Nothing unless a seven-field Levee= line gives a nonzero
        ''' first value and both following fields for that side; later code tests them with Is
        ''' Nothing, which works because PointSingle is a class.
        ''' </summary>
        Dim LeftLevee As PointSingle
        Dim RightLevee As PointSingle
    End Structure

    ''' <summary>
    ''' The two deck lists are closed outlines built by CreateRegionFromStationingHighLowChord, one
    ''' for the upstream face and one for the downstream face; AddBridgeFeature writes each as a WKB
    ''' polygon.
    ''' </summary>
    Private Structure structBridge
        Dim Milage As Single
        Dim Description As String
        Dim UpsreamDistance As Single
        Dim DeckWidth As Single
        Dim ListOfUpstrDeckChordPoints As List(Of PointSingle)
        Dim ListOfDwnstrDeckChordPoints As List(Of PointSingle)
    End Structure

    ''' <summary>
    ''' One record per elevation-line point of a cross section: station is its X, type is the point
    ''' code written into data_add_typ (101 first, 102 last, 2 thalweg, 3 and 4 banks, -1 otherwise)
    ''' and roughness is filled from the #Mann= intervals for data_add_drsnost.
    ''' </summary>
    Private Structure structCSAddData
        Dim index As Integer
        Dim station As Single
        Dim type As Integer
        Dim roughness As Single
    End Structure

#End Region

    Private Const feet_to_meter As Double = 0.3048 'feet * feet_to_meter = meters
    ''' <summary>
    ''' Is_Schema and SI_Units are module-wide state read by every parser below. OpenHecRasPrjFile
    ''' resets both to True, the project file may clear SI_Units, and the geometry file's Viewing
    ''' Rectangle line recomputes Is_Schema, so blocks parsed before that line use the default of
    ''' True and skip the feet conversion of XY.
    ''' </summary>
    Private Is_Schema As Boolean = True
    Private SI_Units As Boolean = True

    ''' <summary>
    ''' Entry point of an import. File names are built as strName plus '.' plus the text after '='
    ''' inside strDirName; for example 'Current Plan=p01' with strName 'river' gives river.p01 in
    ''' strDirName. When several lines match, the last one wins. Nothing is imported if the file has
    ''' fewer than two lines, has no current plan line, or the plan file does not exist; exceptions
    ''' are logged, not rethrown.
    ''' </summary>
    Public Sub OpenHecRasPrjFile(ByVal strFile As String, ByVal strDirName As String, ByVal strName As String)
        Try
            ' Both flags are reset first so a previous import in the same process cannot leave
            ' English units or a non-schematic setting behind.
            SI_Units = True
            Is_Schema = True
            Dim strFileContent() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            If Not strFileContent Is Nothing AndAlso strFileContent.Length > 1 Then
                Dim int_eqi As Integer = 0
                Dim filePath As String = String.Empty
                For i As Integer = 0 To strFileContent.Length - 1
                    If strFileContent(i).Contains("Current Plan=") Then
                        int_eqi = strFileContent(i).IndexOf("=")
                        filePath = My.Computer.FileSystem.CombinePath(strDirName, strName & "." & strFileContent(i).Substring(int_eqi + 1))
                    ElseIf strFileContent(i).Contains("English Units") Then
                        SI_Units = False
                    End If
                Next
                ' The plan is opened only when a Current Plan line produced a path and that file
                ' exists on disk.
                If filePath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(filePath) Then
                    OpenHecRasPlanFile(filePath, strDirName, strName)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:OpenHecRasPrjFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks for 'Geom File=' and 'Flow File=' lines and builds their paths the same way as the
    ''' plan path. Only the geometry path is passed on, and only when that file exists; a plan
    ''' without a geometry line imports nothing.
    ''' </summary>
    Private Sub OpenHecRasPlanFile(ByVal strFile As String, ByVal strDirName As String, ByVal strName As String)
        Try
            Dim strFileContent() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            If Not strFileContent Is Nothing AndAlso strFileContent.Length > 1 Then
                Dim int_eqi As Integer = 0
                Dim file_path_geom As String = String.Empty
                Dim file_path_flow As String = String.Empty
                For i As Integer = 0 To strFileContent.Length - 1
                    If strFileContent(i).Contains("Geom File=") Then
                        int_eqi = strFileContent(i).IndexOf("=")
                        file_path_geom = My.Computer.FileSystem.CombinePath(strDirName, strName & "." & strFileContent(i).Substring(int_eqi + 1))
                    End If
                    If strFileContent(i).Contains("Flow File=") Then
                        int_eqi = strFileContent(i).IndexOf("=")
                        file_path_flow = My.Computer.FileSystem.CombinePath(strDirName, strName & "." & strFileContent(i).Substring(int_eqi + 1))
                    End If
                    ' Once both paths are set the scan ends, so any matching lines further down
                    ' are not read.
                    If file_path_geom.Length > 0 AndAlso file_path_flow.Length > 0 Then
                        Exit For
                    End If
                Next
                If file_path_geom.Length > 0 AndAlso My.Computer.FileSystem.FileExists(file_path_geom) Then
                    OpenHecRasGeometryFile(file_path_geom)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:OpenHecRasPlanFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on block headers. Each reader receives ix ByRef and leaves it on the last line of
    ''' its block, so the ix += 1 at the bottom resumes right after that block. All junctions and
    ''' reaches are collected first, rescaled together when the geometry is schematic, and only then
    ''' written, because reach, segment and cross-section features find junction joints by their
    ''' coordinates.
    ''' </summary>
    Private Sub OpenHecRasGeometryFile(ByVal strFile As String)
        Try
            Dim strFileContent() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            If Not strFileContent Is Nothing AndAlso strFileContent.Length > 1 Then
                Dim ListOfJuctions As New List(Of structJunction)
                Dim ListOfReaches As New List(Of structReach)
                Dim int_eqi As Integer
                Dim ix As Integer = 0
                ' The loop stops before the final line, so a header on the very last line is never
                ' dispatched.
                While ix < strFileContent.Length - 1
                    If strFileContent(ix).Contains("Viewing Rectangle=") Then
                        ' Splitting on '=' and ',' makes element 1 the first number after the
                        ' label. Is_Schema becomes True when element 2 lies within 2 units of it,
                        ' e.g. 'Viewing Rectangle= 0 , 1.5 , ...' counts as schematic while '0 ,
                        ' 1500 , ...' does not.
                        Dim arr_view_rectangle() As String = strFileContent(ix).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                        Dim min_x As Double = Double.Parse(arr_view_rectangle(1))
                        Is_Schema = (Math.Abs(Double.Parse(arr_view_rectangle(2)) - min_x) < 2)
                    ElseIf strFileContent(ix).Contains("Junct Name=") Then
                        Dim junct_obj As structJunction = ReadHecRasGeometry_Junction(strFileContent, ix)
                        ListOfJuctions.Add(junct_obj)
                    ElseIf strFileContent(ix).Contains("River Reach=") Then
                        Dim reach_obj As structReach = ReadHecRasGeometry_Reach(strFileContent, ix)
                        ListOfReaches.Add(reach_obj)
                    End If
                    ix += 1
                End While

                ' --------------------------------------
                If Is_Schema Then
                    ' geometry is just schema and looks nice
                    ' we have to convert it to real coordinates
                    AdjustXYCoordinatesFromSchemaToRealWorld(ListOfReaches, ListOfJuctions)
                End If

                ' create point features - junctions
                If ListOfJuctions.Count > 0 Then
                    ' Junction joints are created before any reach so GetClosestJointFeature can
                    ' attach reach and segment ends to them; each gets SUB_TYPE 1, an empty
                    ' usek_toku_id, milage 0 and, because no address is passed, no connection to a
                    ' profil feature.
                    For i As Integer = 0 To ListOfJuctions.Count - 1
                        AddJointFeature(ListOfJuctions(i).Location, 1, String.Empty, 0)
                    Next
                End If

                ' create line features - reaches, segments
                ' create line features - cross sections, lines (data_add_typ, data_add_drsnost)
                ' create point features - bank lines, levee lines, bridges
                If ListOfReaches.Count > 0 Then
                    ' Each reach writes its own cross sections, segments, bridges and line; the
                    ' junction joints added above are the only features shared between reaches.
                    For i As Integer = 0 To ListOfReaches.Count - 1
                        AddReachFeature(ListOfReaches(i))
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:OpenHecRasGeometryFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one junction block from its 'Junct Name=' line to the next empty line, leaving
    ''' position on that empty line. Connected reaches are collected in file order together with an
    ''' up or dn tag, and 'Junc L&amp;A=' values are collected in file order; the pairing after the
    ''' loop assigns the lengths. Any exception is logged and the partly filled junction is still
    ''' returned.
    ''' </summary>
    Private Function ReadHecRasGeometry_Junction(ByVal arrGeomFileLines() As String, ByRef position As Integer) As structJunction
        Dim junction As New structJunction
        Try
            Dim strLine As String = String.Empty
            Dim arrSplitedLine() As String
            Dim ListOfRiverNme As New List(Of String)
            Dim ListOfReachNme As New List(Of String)
            Dim ListOfUpDnStream As New List(Of String)
            Dim ListOfLengths As New List(Of Single)

            Dim int_eqi As Integer
            int_eqi = arrGeomFileLines(position).IndexOf("=")
            junction.Name = arrGeomFileLines(position).Substring(int_eqi + 1).Trim
            position += 1

            ' The block ends at the first empty line; running past the end of the array throws,
            ' and the exception is logged by the catch below.
            Do
                If arrGeomFileLines(position).Contains("Junct Desc=") Then
                    arrSplitedLine = arrGeomFileLines(position).Split(New String() {"=", ","}, _
                                                            StringSplitOptions.RemoveEmptyEntries)
                    junction.Description = arrSplitedLine(1).Trim
                ElseIf arrGeomFileLines(position).Contains("Junct X Y & Text X Y=") Then
                    arrSplitedLine = arrGeomFileLines(position).Split(New String() {"=", ","}, _
                                                            StringSplitOptions.RemoveEmptyEntries)
                    junction.Location = New unEdPoint
                    ' X and Y are converted to meters only for English units on a real-world
                    ' geometry; schematic coordinates keep their values and are rescaled later as
                    ' a whole.
                    junction.Location.X = Double.Parse(arrSplitedLine(1))
                    junction.Location.Y = Double.Parse(arrSplitedLine(2))
                    If SI_Units = False AndAlso Is_Schema = False Then
                        junction.Location.X *= feet_to_meter
                        junction.Location.Y *= feet_to_meter
                    End If
                ElseIf arrGeomFileLines(position).Contains("Up River,Reach=") OrElse arrGeomFileLines(position).Contains("Dn River,Reach=") Then
                    ' Splitting 'Up River,Reach=Main,Upper' on '=' and ',' yields Up River, Reach,
                    ' Main and Upper, so elements 2 and 3 are the river and reach names.
                    arrSplitedLine = arrGeomFileLines(position).Split(New String() {"=", ","}, _
                                                            StringSplitOptions.RemoveEmptyEntries)
                    ListOfRiverNme.Add(arrSplitedLine(2).Trim)
                    ListOfReachNme.Add(arrSplitedLine(3).Trim)
                    If arrGeomFileLines(position).Contains("Up River,Reach=") Then
                        ListOfUpDnStream.Add("up")
                    Else
                        ListOfUpDnStream.Add("dn")
                    End If
                ElseIf arrGeomFileLines(position).Contains("Junc L&A=") Then
                    arrSplitedLine = arrGeomFileLines(position).Split(New String() {"=", ","}, _
                                                            StringSplitOptions.RemoveEmptyEntries)
                    ' Only the first number after '=' is kept as the junction length.
                    ListOfLengths.Add(Single.Parse(arrSplitedLine(1)))
                End If
                position += 1
            Loop While arrGeomFileLines(position).Length > 0

            ' we need to know number of downstream reaches and pair (river_name, reach_name) to know which part of junction length
            ' is used for downstream direction on which reach
            junction.ListOfLengths = New List(Of structJunctionLength)
            ' Lengths are paired with reaches by order. With exactly one upstream reach, it is
            ' paired with each downstream reach in turn; otherwise, with exactly one downstream
            ' reach, each upstream reach is paired with it. Example: up Main/Upper, dn Main/Lower
            ' and Trib/A with lengths 50 and 80 give Upper to Lower 50 and Upper to A 80. Fewer
            ' length lines than pairs makes ListOfLengths(arr_pos) throw, which is logged.
            Dim up_stream_count As Integer = 0
            Dim down_stream_count As Integer = 0
            For i As Integer = 0 To ListOfUpDnStream.Count - 1
                If String.Equals(ListOfUpDnStream(i), "up") Then
                    up_stream_count += 1
                Else
                    down_stream_count += 1
                End If
            Next
            ' With one upstream and one downstream reach this first branch is taken; with neither
            ' count equal to one no pair is produced and the list stays empty.
            If up_stream_count = 1 Then
                Dim up_river_name As String = String.Empty
                Dim up_reach_name As String = String.Empty
                For i As Integer = 0 To ListOfUpDnStream.Count - 1
                    If String.Equals(ListOfUpDnStream(i), "up") Then
                        up_river_name = ListOfRiverNme(i)
                        up_reach_name = ListOfReachNme(i)
                        Exit For
                    End If
                Next
                Dim arr_pos As Integer = 0
                For i As Integer = 0 To ListOfUpDnStream.Count - 1
                    If String.Equals(ListOfUpDnStream(i), "dn") Then
                        Dim struct_item As New structJunctionLength
                        struct_item.From_RiverName = up_river_name
                        struct_item.From_ReachName = up_reach_name
                        struct_item.To_RiverName = ListOfRiverNme(i)
                        struct_item.To_ReachName = ListOfReachNme(i)
                        struct_item.JunctionLength = ListOfLengths(arr_pos)
                        arr_pos += 1
                        junction.ListOfLengths.Add(struct_item)
                    End If
                Next
            ElseIf down_stream_count = 1 Then
                Dim dn_river_name As String = String.Empty
                Dim dn_reach_name As String = String.Empty
                For i As Integer = 0 To ListOfUpDnStream.Count - 1
                    If String.Equals(ListOfUpDnStream(i), "dn") Then
                        dn_river_name = ListOfRiverNme(i)
                        dn_reach_name = ListOfReachNme(i)
                        Exit For
                    End If
                Next
                Dim arr_pos As Integer = 0
                For i As Integer = 0 To ListOfUpDnStream.Count - 1
                    If String.Equals(ListOfUpDnStream(i), "up") Then
                        Dim struct_item As New structJunctionLength
                        struct_item.From_RiverName = ListOfRiverNme(i)
                        struct_item.From_ReachName = ListOfReachNme(i)
                        struct_item.To_RiverName = dn_river_name
                        struct_item.To_ReachName = dn_reach_name
                        struct_item.JunctionLength = ListOfLengths(arr_pos)
                        arr_pos += 1
                        junction.ListOfLengths.Add(struct_item)
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ReadHecRasGeometry_Junction", ex, "")
        End Try
        Return junction
    End Function

    ''' <summary>
    ''' Reads a reach from its 'River Reach=' line: the header names, the 'Reach XY=' polyline up to
    ''' the first empty line, then every cross-section and bridge block until the next 'River
    ''' Reach=' line or the last line of the file. Blocks of other types are skipped line by line;
    ''' exceptions are logged and the reach is returned as far as it was filled.
    ''' </summary>
    Private Function ReadHecRasGeometry_Reach(ByVal arrGeomFileLines() As String, ByRef position As Integer) As structReach
        Dim reach As New structReach
        Try
            reach.ListOfReachPoints = New List(Of unEdPoint)
            reach.ListOfCrossSections = New List(Of structCrosSection)
            reach.ListOfBridges = New List(Of structBridge)

            Dim strLine As String = String.Empty
            Dim arrSplitedLine() As String
            Dim int_eqi As Integer

            int_eqi = arrGeomFileLines(position).IndexOf("=")
            reach.ReachName = arrGeomFileLines(position).Substring(int_eqi + 1).Trim
            ' Without a comma both names equal the whole header text; with 'Main,Upper' the river
            ' becomes Main and the reach Upper.
            reach.RiverName = reach.ReachName
            int_eqi = reach.ReachName.IndexOf(",")
            If int_eqi > 0 Then
                ' RiverName,ReachNumber
                arrSplitedLine = reach.ReachName.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                reach.ReachName = arrSplitedLine(1).Trim
                reach.RiverName = arrSplitedLine(0).Trim
            End If
            position += 1

            Do
                If arrGeomFileLines(position).Contains("Reach XY=") Then
                    int_eqi = arrGeomFileLines(position).IndexOf("=")
                    ' The number after '=' is the declared vertex count; following lines are
                    ' consumed until the number of points read equals it.
                    Dim numOfPoints As Integer = Integer.Parse(arrGeomFileLines(position).Substring(int_eqi + 1))
                    ' start of reading coordinates
                    Do
                        position += 1
                        strLine = arrGeomFileLines(position)
                        ' Each line holds fixed-width 16-character X and Y fields; pairs are taken
                        ' while more than 31 characters remain, so a 64-character line gives two
                        ' points and a trailing partial field is ignored.
                        Do While strLine.Length > 31
                            Dim pt As New unEdPoint
                            pt.X = Double.Parse(strLine.Substring(0, 16))
                            strLine = strLine.Substring(16)
                            pt.Y = Double.Parse(strLine.Substring(0, 16))
                            strLine = strLine.Substring(16)
                            If SI_Units = False AndAlso Is_Schema = False Then
                                pt.X *= feet_to_meter
                                pt.Y *= feet_to_meter
                            End If
                            reach.ListOfReachPoints.Add(pt)
                        Loop
                    Loop While reach.ListOfReachPoints.Count <> numOfPoints
                    ' end of reading coordinates
                End If
                position += 1
            Loop While arrGeomFileLines(position).Length > 0
            ' end of reading reach coordinates

            ' read all cross sections if there are any
            position += 1
            ' The empty line ending the XY block has just been skipped; maxLine bounds the scan so
            ' the final line of the file is never examined.
            Dim maxLine As Integer = arrGeomFileLines.Count - 1
            Do
                ' read all cross sections of actual reach
                ' as soon new reach is detected - break
                If arrGeomFileLines(position).Contains("River Reach=") Then
                    ' Stepping back one line lets OpenHecRasGeometryFile's increment land on this
                    ' header, so the next reach is read by a fresh call.
                    position -= 1
                    Exit Do
                ElseIf arrGeomFileLines(position).Contains("Type RM Length L Ch R =") Then
                    arrSplitedLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                    ' The first number after '=' is the block type: 1 is read as a cross section
                    ' and 3 as a bridge. Each reader leaves position on the empty line ending its
                    ' block.
                    Dim typeCode As Integer = Integer.Parse(arrSplitedLine(1))
                    If typeCode = 1 Then
                        ' cross section object
                        Dim cross_section As structCrosSection = ReadHecRasGeometry_CrossSection(arrGeomFileLines, position)
                        reach.ListOfCrossSections.Add(cross_section)
                    ElseIf typeCode = 3 Then
                        ' bridge object
                        Dim bridge As structBridge = ReadHecRasGeometry_Bridge(arrGeomFileLines, position)
                        reach.ListOfBridges.Add(bridge)
                    End If
                End If
                position += 1
            Loop While position < maxLine

            ' sort cross sections by milage, from the highest to the lowest
            reach.ListOfCrossSections.Sort(AddressOf CompareCrosSectionsByMilage)
            ' Sort ascends by Milage and Reverse turns it into highest first, the order
            ' ProcessAllCrossSectionsOfReach lays cross sections along the reach from its first
            ' vertex.
            reach.ListOfCrossSections.Reverse()

        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ReadHecRasGeometry_Reach", ex, "")
        End Try
        Return reach
    End Function

    ''' <summary>
    ''' Parses one 'Type RM Length L Ch R =' block up to its terminating empty line and leaves
    ''' position there. Stations, elevations and lengths are converted from feet whenever English
    ''' units are set; cut-line XY follows the same schematic rule as the reach polyline. Exceptions
    ''' are logged and the partly filled cross section is returned.
    ''' </summary>
    Private Function ReadHecRasGeometry_CrossSection(ByVal arrGeomFileLines() As String, ByRef position As Integer) As structCrosSection
        Dim crossSection As New structCrosSection
        Try
            ' common variables
            Dim strLine As String = String.Empty
            Dim numOfPoints As Integer = 0
            Dim intChar As Integer = 0
            Dim arrReadLine() As String

            crossSection.ListOfXSCutLinePoint = New List(Of unEdPoint)
            crossSection.ListOfXSElevLinePoint = New List(Of PointSingle)
            crossSection.ListOfElevRough = New List(Of PointSingle)
            crossSection.ListOfElevIneffective = New List(Of PointSingle)

            ' first line
            arrReadLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
            ' After splitting on '=' and ',' element 2 is the milage and elements 3 to 5 the left,
            ' center and right downstream lengths; e.g. 'Type RM Length L Ch R = 1
            ' ,12.5*,100,110,120' gives milage 12.5 with lengths 100, 110 and 120. A trailing '*'
            ' on the milage is removed before parsing.
            arrReadLine(2) = arrReadLine(2).Trim
            If String.Equals(arrReadLine(2).Substring(arrReadLine(2).Length - 1, 1), "*") Then
                arrReadLine(2) = arrReadLine(2).Substring(0, arrReadLine(2).Length - 1)
            End If
            crossSection.Milage = Single.Parse(arrReadLine(2))
            crossSection.DwnstrReachLength_LOB = Single.Parse(arrReadLine(3))
            crossSection.DwnstrReachLength_Center = Single.Parse(arrReadLine(4))
            crossSection.DwnstrReachLength_ROB = Single.Parse(arrReadLine(5))
            If SI_Units = False Then
                crossSection.DwnstrReachLength_LOB *= feet_to_meter
                crossSection.DwnstrReachLength_Center *= feet_to_meter
                crossSection.DwnstrReachLength_ROB *= feet_to_meter
            End If
            position += 1

            Do
                ' The description is the single line after 'BEGIN DESCRIPTION:' or the text after
                ' 'Node Desc='; whichever comes later in the block wins.
                If arrGeomFileLines(position).Contains("BEGIN DESCRIPTION:") Then
                    position += 1
                    crossSection.Description = arrGeomFileLines(position).Trim
                ElseIf arrGeomFileLines(position).Contains("Node Desc=") Then
                    intChar = arrGeomFileLines(position).IndexOf("=")
                    crossSection.Description = arrGeomFileLines(position).Substring(intChar + 1).Trim
                ElseIf arrGeomFileLines(position).Contains("XS GIS Cut Line=") Then
                    strLine = String.Empty

                    intChar = arrGeomFileLines(position).IndexOf("=")
                    numOfPoints = Integer.Parse(arrGeomFileLines(position).Substring(intChar + 1))
                    Do
                        ' start of reading coordinates
                        position += 1
                        strLine = arrGeomFileLines(position)
                        ' Same 16-character X/Y layout and point-count rule as the reach XY block.
                        Do While strLine.Length > 31
                            Dim pt As New unEdPoint
                            pt.X = Double.Parse(strLine.Substring(0, 16))
                            strLine = strLine.Substring(16)
                            pt.Y = Double.Parse(strLine.Substring(0, 16))
                            strLine = strLine.Substring(16)
                            If SI_Units = False AndAlso Is_Schema = False Then
                                pt.X *= feet_to_meter
                                pt.Y *= feet_to_meter
                            End If
                            crossSection.ListOfXSCutLinePoint.Add(pt)
                        Loop
                    Loop While crossSection.ListOfXSCutLinePoint.Count <> numOfPoints
                    ' end of reading coordinates
                ElseIf arrGeomFileLines(position).Contains("#Sta/Elev=") Then
                    strLine = String.Empty

                    intChar = arrGeomFileLines(position).IndexOf("=")
                    numOfPoints = Integer.Parse(arrGeomFileLines(position).Substring(intChar + 1))
                    Do
                        ' start of reading coordinates
                        position += 1
                        strLine = arrGeomFileLines(position)
                        ' Station/elevation pairs use 8-character fields, so each pass needs more
                        ' than 15 characters; an 80-character line yields five pairs.
                        Do While strLine.Length > 15
                            Dim pt As New PointSingle
                            pt.X = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            pt.Y = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            If SI_Units = False Then
                                pt.X *= feet_to_meter
                                pt.Y *= feet_to_meter
                            End If
                            crossSection.ListOfXSElevLinePoint.Add(pt)
                        Loop
                    Loop While crossSection.ListOfXSElevLinePoint.Count <> numOfPoints
                    ' end of reading coordinates
                ElseIf arrGeomFileLines(position).Contains("#Mann=") Then
                    strLine = String.Empty

                    arrReadLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                    numOfPoints = Integer.Parse(arrReadLine(1))
                    Do
                        ' start of reading coordinates
                        position += 1
                        strLine = arrGeomFileLines(position)
                        ' Each triple fills X, Y and Z from three 8-character fields; only the
                        ' station in X is converted, and ProcessCutAndElevationLinesOfCrossSection
                        ' later uses Y as the roughness of the interval starting at X.
                        Do While strLine.Length > 23 ' 3 x single = 3 x 8 chars = 24 chars
                            Dim pt As New PointSingle
                            pt.X = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            pt.Y = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            pt.Z = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            If SI_Units = False Then
                                pt.X *= feet_to_meter
                            End If
                            crossSection.ListOfElevRough.Add(pt)
                        Loop
                    Loop While crossSection.ListOfElevRough.Count <> numOfPoints
                    ' end of reading coordinates
                ElseIf arrGeomFileLines(position).Contains("#XS Ineff=") Then
                    strLine = String.Empty

                    arrReadLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                    numOfPoints = Integer.Parse(arrReadLine(1))
                    Do
                        ' start of reading coordinates
                        position += 1
                        strLine = arrGeomFileLines(position)
                        Do While strLine.Length > 23 ' 3 x single = 3 x 8 chars = 24 chars
                            Dim pt As New PointSingle
                            ' The station comes from the first field, or from the second when the
                            ' first is blank or zero; the third field is stored in Y and converted
                            ' together with the station.
                            If strLine.Substring(0, 8).Trim.Length > 0 Then
                                pt.X = Single.Parse(strLine.Substring(0, 8))
                            End If
                            strLine = strLine.Substring(8)
                            If pt.X = 0 AndAlso strLine.Substring(0, 8).Trim.Length > 0 Then
                                pt.X = Single.Parse(strLine.Substring(0, 8))
                            End If
                            strLine = strLine.Substring(8)
                            pt.Y = Single.Parse(strLine.Substring(0, 8))
                            strLine = strLine.Substring(8)
                            If SI_Units = False Then
                                pt.X *= feet_to_meter
                                pt.Y *= feet_to_meter
                            End If
                            crossSection.ListOfElevIneffective.Add(pt)
                        Loop
                    Loop While crossSection.ListOfElevIneffective.Count <> numOfPoints
                    ' end of reading coordinates
                ElseIf arrGeomFileLines(position).Contains("Levee=") Then
                    ' Splitting with StringSplitOptions.None keeps empty fields in their
                    ' positions; exactly seven parts are expected, the left side in elements 1 to
                    ' 3 and the right in 4 to 6. A side is kept only when its first value is
                    ' nonzero and both following fields are non-blank; that first value goes to Z,
                    ' the second to X and the third to Y.
                    arrReadLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.None)
                    If arrReadLine.Length = 7 Then
                        If Single.Parse(arrReadLine(1)) <> 0 AndAlso arrReadLine(2).Trim.Length > 0 AndAlso arrReadLine(3).Trim.Length > 0 Then
                            crossSection.LeftLevee = New PointSingle
                            crossSection.LeftLevee.Z = Single.Parse(arrReadLine(1))
                            crossSection.LeftLevee.X = Single.Parse(arrReadLine(2))
                            crossSection.LeftLevee.Y = Single.Parse(arrReadLine(3))
                            If SI_Units = False Then
                                crossSection.LeftLevee.X *= feet_to_meter
                                crossSection.LeftLevee.Y *= feet_to_meter
                            End If
                        End If
                        If Single.Parse(arrReadLine(4)) <> 0 AndAlso arrReadLine(5).Trim.Length > 0 AndAlso arrReadLine(6).Trim.Length > 0 Then
                            crossSection.RightLevee = New PointSingle
                            crossSection.RightLevee.Z = Single.Parse(arrReadLine(4))
                            crossSection.RightLevee.X = Single.Parse(arrReadLine(5))
                            crossSection.RightLevee.Y = Single.Parse(arrReadLine(6))
                            If SI_Units = False Then
                                crossSection.RightLevee.X *= feet_to_meter
                                crossSection.RightLevee.Y *= feet_to_meter
                            End If
                        End If
                    End If
                ElseIf arrGeomFileLines(position).Contains("Bank Sta=") Then
                    arrReadLine = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                    ' These stations must later equal an elevation-line station exactly, because
                    ' GetIndexOfValue_X compares with =; both sides go through the same conversion
                    ' so converted values can still match.
                    crossSection.BankStations_LOB = Single.Parse(arrReadLine(1))
                    crossSection.BankStations_ROB = Single.Parse(arrReadLine(2))
                    If SI_Units = False Then
                        crossSection.BankStations_LOB *= feet_to_meter
                        crossSection.BankStations_ROB *= feet_to_meter
                    End If
                End If
                position += 1
            Loop While arrGeomFileLines(position).Length > 0
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ReadHecRasGeometry_CrossSection", ex, "")
        End Try
        Return crossSection
    End Function

    ''' <summary>
    ''' Parses a bridge block (type 3) to its empty line and leaves position there. Milage is read
    ''' as for a cross section, including the '*' strip; only the deck header and its data lines are
    ''' decoded, every other line of the block is passed over.
    ''' </summary>
    Private Function ReadHecRasGeometry_Bridge(ByVal arrGeomFileLines() As String, ByRef position As Integer) As structBridge
        Dim bridge As New structBridge
        Try
            Dim arrReadLine() As String = arrGeomFileLines(position).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
            arrReadLine(2) = arrReadLine(2).Trim
            If String.Equals(arrReadLine(2).Substring(arrReadLine(2).Length - 1, 1), "*") Then
                arrReadLine(2) = arrReadLine(2).Substring(0, arrReadLine(2).Length - 1)
            End If
            bridge.Milage = Single.Parse(arrReadLine(2))
            position += 1

            Dim strLine As String = String.Empty
            Do
                If arrGeomFileLines(position).Contains("BEGIN DESCRIPTION:") Then
                    position += 1
                    bridge.Description = arrGeomFileLines(position).Trim
                ElseIf arrGeomFileLines(position).Contains("Deck Dist Width WeirC Skew NumUp NumDn MinLoCord MaxHiCord MaxSubmerge Is_Ogee") Then
                    position += 1
                    ' The line after the deck header is comma separated: element 0 is the upstream
                    ' distance, 1 the deck width, 4 and 5 the numbers of upstream and downstream
                    ' deck points, matching the Dist, Width, NumUp and NumDn labels of the header.
                    arrReadLine = arrGeomFileLines(position).Split(New String() {","}, StringSplitOptions.None)
                    bridge.UpsreamDistance = Single.Parse(arrReadLine(0))
                    bridge.DeckWidth = Single.Parse(arrReadLine(1))
                    If SI_Units = False Then
                        bridge.UpsreamDistance *= feet_to_meter
                        bridge.DeckWidth *= feet_to_meter
                    End If
                    Dim num_upstr_xy As Integer = Integer.Parse(arrReadLine(4))
                    Dim num_dwnstr_xy As Integer = Integer.Parse(arrReadLine(5))
                    ' Six lines follow: upstream stations, high chords and low chords, then the
                    ' same three for the downstream side, each as consecutive 8-character fields
                    ' that must all fit on one line.
                    position += 1
                    strLine = arrGeomFileLines(position)
                    Dim upstr_stationings As New List(Of Single)
                    For i As Integer = 1 To num_upstr_xy
                        upstr_stationings.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    position += 1
                    strLine = arrGeomFileLines(position)
                    Dim upstr_high_chords As New List(Of Single)
                    For i As Integer = 1 To num_upstr_xy
                        upstr_high_chords.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    position += 1
                    strLine = arrGeomFileLines(position)
                    Dim upstr_low_chords As New List(Of Single)
                    For i As Integer = 1 To num_upstr_xy
                        upstr_low_chords.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    bridge.ListOfUpstrDeckChordPoints = CreateRegionFromStationingHighLowChord(upstr_stationings, upstr_high_chords, upstr_low_chords)

                    position += 1
                    strLine = arrGeomFileLines(position)
                    ' The three lists are reused for the downstream side; the upstream outline was
                    ' already built as a new list, so clearing them does not change it.
                    upstr_stationings.Clear()
                    For i As Integer = 1 To num_dwnstr_xy
                        upstr_stationings.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    position += 1
                    strLine = arrGeomFileLines(position)
                    upstr_high_chords.Clear()
                    For i As Integer = 1 To num_dwnstr_xy
                        upstr_high_chords.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    position += 1
                    strLine = arrGeomFileLines(position)
                    upstr_low_chords.Clear()
                    For i As Integer = 1 To num_dwnstr_xy
                        upstr_low_chords.Add(Single.Parse(strLine.Substring(0, 8)))
                        strLine = strLine.Substring(8)
                    Next
                    bridge.ListOfDwnstrDeckChordPoints = CreateRegionFromStationingHighLowChord(upstr_stationings, upstr_high_chords, upstr_low_chords)
                End If
                position += 1
            Loop While arrGeomFileLines(position).Length > 0
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ReadHecRasGeometry_Bridge", ex, "")
        End Try
        Return bridge
    End Function

    ''' <summary>
    ''' Writes one reach and everything attached to it, in an order each step depends on: cross
    ''' sections add profil features and thalweg joints and may insert vertices into
    ''' reach.ListOfReachPoints, segments are cut between those joints, bridges are placed on the
    ''' segments, the reach line is added with the possibly extended vertex list, and finally IDs
    ''' are re-keyed. Nothing happens without a usek_toku table or reach vertices.
    ''' </summary>
    Private Sub AddReachFeature(ByVal reach As structReach)
        Try
            If unEdService.Tables.ContainsKey("usek_toku") AndAlso reach.ListOfReachPoints.Count > 0 Then
                ProcessAllCrossSectionsOfReach(reach)

                CreateSegmentsOfReach(reach)

                ' process objects (bridges)
                ProcessAllObjectsOfReach(reach)

                ' create line feature - reaches
                Dim Graphic As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, reach.ListOfReachPoints)
                ' The reach line is built only now so that vertices inserted at cross-section
                ' crossings are part of it.
                Dim Style As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(Graphic.Type)
                Dim Feature As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(Graphic)
                Feature.Style = Style
                unEdService.Tables("usek_toku").FeatureAdd(Feature)
                If Feature Is Nothing = False Then
                    ' Set UnEdID
                    Feature.sellaTiaID = String.Format("{0}.{1}", Feature.sellaTiaID, reach.ReachName.Replace(" ", ""))

                    ' Set Attributes
                    Feature.DataRow.Item("SUB_TYPE") = -1

                    ' Set From and To Feature Connections
                    Dim pt_from As unEdPoint = reach.ListOfReachPoints.Item(0)
                    Dim pt_to As unEdPoint = reach.ListOfReachPoints.Item(reach.ListOfReachPoints.Count - 1)
                    ' Each end attaches to the first joint found within 0.01 of the first or last
                    ' vertex; an end with no joint there stays unconnected.
                    Dim joint_from As sellaTia.TypeLib.IFeature = GetClosestJointFeature(pt_from)
                    If Not joint_from Is Nothing Then
                        Feature.FromConnection = objFactory.GetNewFeatureConnection("stycnik", joint_from.sellaTiaID)
                    End If
                    joint_from = GetClosestJointFeature(pt_to)
                    If Not joint_from Is Nothing Then
                        Feature.ToConnection = objFactory.GetNewFeatureConnection("stycnik", joint_from.sellaTiaID)
                    End If

                    Feature.DataRow.Item("DATUM") = Date.Now
                    ' c_tok holds the river name, while the reach name is carried only in the ID
                    ' suffix.
                    Feature.DataRow.Item("c_tok") = reach.RiverName

                    ' Update unEdID of reach and connected objects - cross sections and segments
                    AdjustReachAndObjectsUnEdIDs(reach.ReachName, Feature.sellaTiaID)
                End If

            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AddReachFeature", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Re-keys usek_toku_id from the reach name to the new reach feature's unEdID on segments,
    ''' cross sections and joints. Segments and cross sections carry the name without spaces, as
    ''' AddSegmentFeature and AddCrossSectionFeature store it. Single quotes are doubled for the
    ''' filter text.
    ''' </summary>
    Private Sub AdjustReachAndObjectsUnEdIDs(ByVal reach_name As String, ByVal reach_unedid As String)
        Try
            Dim milage As Single = 0.0F
            Dim SqlWhere As String = String.Empty
            Dim List_Seg As List(Of sellaTia.TypeLib.IFeature) = Nothing
            Dim List_CSFs As List(Of sellaTia.TypeLib.IFeature) = Nothing

            ' segments
            SqlWhere = String.Format("ENABLED=True and usek_toku_id='{0}'", reach_name.Replace(" ", "").Replace("'", "''"))
            ' Segments and cross sections are matched by the reach name without spaces, as they
            ' stored it; the joint query below keeps spaces because AddJointFeature stores the
            ' name unchanged.
            List_Seg = unEdService.Table("segment_toku").SelectFeatures(SqlWhere)
            If List_Seg Is Nothing = False AndAlso List_Seg.Count > 0 Then
                For i As Integer = 0 To List_Seg.Count - 1
                    List_Seg(i).DataRow.Item("usek_toku_id") = reach_unedid
                Next
            End If

            ' cs
            SqlWhere = String.Format("ENABLED=True and usek_toku_id='{0}'", reach_name.Replace(" ", "").Replace("'", "''"))
            ' Cross sections are re-keyed before the joint loop because that loop finds profil
            ' features by the new reach ID.
            List_CSFs = unEdService.Table("profil").SelectFeatures(SqlWhere)
            If List_CSFs Is Nothing = False AndAlso List_CSFs.Count > 0 Then
                For i As Integer = 0 To List_CSFs.Count - 1
                    List_CSFs(i).DataRow.Item("usek_toku_id") = reach_unedid
                Next
            End If

            ' joint connection to cs
            SqlWhere = String.Format("ENABLED=True and usek_toku_id='{0}'", reach_name.Replace("'", "''"))
            List_Seg = unEdService.Table("stycnik").SelectFeatures(SqlWhere)
            If List_Seg Is Nothing = False AndAlso List_Seg.Count > 0 Then
                For i As Integer = 0 To List_Seg.Count - 1
                    With List_Seg(i).DataRow
                        .Item("usek_toku_id") = reach_unedid
                        ' A joint linked to profil still points at the reach name and milage it
                        ' was created with; here the profil feature with the new reach ID and the
                        ' same staniceni is found and the connection is rebuilt with that
                        ' feature's sellaTiaID, keeping the stored address. The 'R' format
                        ' round-trips the Single so the filter compares the same value; zero or
                        ' several matches leave the connection unchanged.
                        If Not List_Seg(i).ToConnection Is Nothing AndAlso String.Equals(List_Seg(i).ToConnection.FeatureTable, "profil") Then
                            SqlWhere = String.Format("ENABLED=True AND usek_toku_id='{0}' AND staniceni={1}", reach_unedid.Replace("'", "''"), CSng(.Item("staniceni")).ToString("R"))
                            List_CSFs = unEdService.Table("profil").SelectFeatures(SqlWhere)
                            If Not List_CSFs Is Nothing AndAlso List_CSFs.Count = 1 Then
                                milage = List_Seg(i).ToConnection.FeatureAddress
                                List_Seg(i).ToConnection = objFactory.GetNewFeatureConnection("profil", List_CSFs(0).sellaTiaID, milage)
                            End If
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AdjustReachAndObjectsUnEdIDs", ex, "")
        End Try
    End Sub

#Region "REACH CS DATA PROCESSING"

    ''' <summary>
    ''' Places each cross section along the reach polyline by scaling cumulative downstream center
    ''' lengths to the polyline length. Example: polyline 250 and center lengths 100, 150 and 250
    ''' sum to 500, coefficient 2, so the addresses are 0, 50 and 125. The last section's own length
    ''' enters the sum but no address, and an address beyond the polyline end is clamped to it.
    ''' </summary>
    Private Sub ProcessAllCrossSectionsOfReach(ByVal reach As structReach)
        Try
            If reach.ListOfCrossSections.Count > 0 Then
                Dim reach_length As Double = LengthOfPolyline(reach.ListOfReachPoints)
                Dim milage_cs_length As Single = 0.0F
                For cs_index As Integer = 0 To reach.ListOfCrossSections.Count - 1
                    milage_cs_length += reach.ListOfCrossSections(cs_index).DwnstrReachLength_Center
                Next
                Dim coefficient As Double = milage_cs_length / reach_length
                Dim cs_address_on_reach As Single = 0

                milage_cs_length = 0
                For cs_index As Integer = 0 To reach.ListOfCrossSections.Count - 1
                    ' The running sum excludes the current section, so the first section always
                    ' sits at address 0, the reach start.
                    cs_address_on_reach = milage_cs_length / coefficient
                    If cs_address_on_reach > reach_length Then
                        cs_address_on_reach = reach_length
                    End If
                    AddCrossSectionFeature(reach.ListOfCrossSections(cs_index), reach.ReachName, reach.ListOfReachPoints, cs_address_on_reach)
                    milage_cs_length += reach.ListOfCrossSections(cs_index).DwnstrReachLength_Center
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ProcessAllCrossSectionsOfReach", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the 3D cross-section line through ProcessCutAndElevationLinesOfCrossSection, which
    ''' also creates the section's joint points, then writes the profil feature. Its ID is the
    ''' feature's ID after FeatureAdd plus '.' plus milage, usek_toku_id is the reach name without
    ''' spaces until AdjustReachAndObjectsUnEdIDs replaces it, and two WKB line strings store
    ''' station against point type and station against roughness.
    ''' </summary>
    Private Sub AddCrossSectionFeature(ByVal cs As structCrosSection, ByVal reach_name As String, ByRef list_of_reach_point As List(Of unEdPoint), ByVal cs_address_on_reach As Single)
        Try
            If unEdService.Tables.ContainsKey("profil") Then
                Dim ListOfCSAddData As New List(Of structCSAddData)
                ' reach_name is passed before spaces are removed, so joints keep the name
                ' CreateSegmentsOfReach and ProcessAllObjectsOfReach query with;
                ' list_of_reach_point is ByRef and may gain vertices here.
                Dim listCSFPoint As List(Of unEdPoint) = ProcessCutAndElevationLinesOfCrossSection(cs, reach_name, list_of_reach_point, cs_address_on_reach, ListOfCSAddData)

                ' create line feature - cross sections, lines (data_add_typ, data_add_drsnost)
                Dim Graphic As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, listCSFPoint)
                Dim Style As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(Graphic.Type)
                Dim Feature As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(Graphic)
                Feature.Style = Style
                unEdService.Tables("profil").FeatureAdd(Feature)
                If Feature Is Nothing = False Then
                    If reach_name.Contains(" ") Then
                        reach_name = reach_name.Replace(" ", "")
                    End If

                    ' Set UnEdID
                    Feature.sellaTiaID = String.Format("{0}.{1}", Feature.sellaTiaID, cs.Milage)

                    ' Set Attributes
                    Feature.DataRow.Item("SUB_TYPE") = 1

                    ' Set From and To Feature Connections
                    Dim ptFrom As unEdPoint = listCSFPoint(0)
                    Dim ptTo As unEdPoint = listCSFPoint(listCSFPoint.Count - 1)
                    Dim jointFrom As sellaTia.TypeLib.IFeature = GetClosestJointFeature(ptFrom)
                    If Not jointFrom Is Nothing Then
                        Feature.FromConnection = objFactory.GetNewFeatureConnection("stycnik", jointFrom.sellaTiaID)
                    End If
                    jointFrom = GetClosestJointFeature(ptTo)
                    If Not jointFrom Is Nothing Then
                        Feature.ToConnection = objFactory.GetNewFeatureConnection("stycnik", jointFrom.sellaTiaID)
                    End If

                    Feature.DataRow.Item("DATUM") = Date.Now
                    Feature.DataRow.Item("usek_toku_id") = reach_name
                    Feature.DataRow.Item("staniceni") = cs.Milage
                    Feature.DataRow.Item("popis") = cs.Description
                    ' One array slot per elevation-line point, so both WKB strings share the same
                    ' station sequence.
                    Dim last_index As Integer = ListOfCSAddData.Count - 1
                    Dim listOfStation(last_index) As Double
                    Dim listOfType(last_index) As Double
                    For i As Integer = 0 To last_index
                        listOfStation(i) = ListOfCSAddData(i).station
                        listOfType(i) = ListOfCSAddData(i).type
                    Next
                    ' Buffer is 9 header bytes plus 16 per point; with 12 elevation points that is
                    ' 9 + 192 = 201 bytes.
                    Dim byteBufferSize As Integer = 9 + listOfStation.Length * 16 'byte + int32 + n x (double + double)

                    Dim byteBuffer(byteBufferSize - 1) As Byte
                    Dim pos As Integer = 0
                    SetWKBLineStringToByteArray(listOfStation, listOfType, pos, byteBuffer)
                    Feature.DataRow.Item("data_add_typ") = byteBuffer

                    ' The second buffer reuses the stations with roughness in place of type;
                    ' stations before the first roughness interval keep 0.
                    For i As Integer = 0 To last_index
                        listOfType(i) = ListOfCSAddData(i).roughness
                    Next
                    byteBuffer = Nothing
                    byteBufferSize = 9 + listOfStation.Length * 16 'byte + int32 + n x (double + double)
                    ReDim byteBuffer(byteBufferSize - 1)
                    pos = 0
                    SetWKBLineStringToByteArray(listOfStation, listOfType, pos, byteBuffer)
                    Feature.DataRow.Item("data_add_drsnost") = byteBuffer
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AddCrosSectionFeature", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Produces the cross section as a 3D polyline and creates its joint points. It picks the
    ''' thalweg, positions the section either by building a three-point cut line perpendicular to
    ''' the reach or by using the file's cut line and merging the thalweg into the reach polyline,
    ''' then maps elevation points onto the cut line. cs is a structure copy but its lists are
    ''' shared references, so inserts here change the stored cross section. Returns Nothing if an
    ''' exception occurs before the line is built.
    ''' </summary>
    Private Function ProcessCutAndElevationLinesOfCrossSection(ByVal cs As structCrosSection, ByVal reach_name As String, ByRef list_of_reach_point As List(Of unEdPoint), ByVal cs_address_on_reach As Single, ByRef ListOfCSAddData As List(Of structCSAddData)) As List(Of unEdPoint)
        Dim listCSPoint As List(Of unEdPoint) = Nothing
        Try
            Dim point1 As unEdPoint
            Dim point2 As unEdPoint
            Dim point3 As unEdPoint
            Dim point_index As Integer
            Dim x_cs As Single = 0
            Dim z_cs As Single = 0
            Dim index_of_lowest_value As Integer
            Dim reach_point_index As Integer = 0
            Dim reach_point_address As Single = 0

            index_of_lowest_value = GetIndexOfLowestValue_Y(cs.ListOfXSElevLinePoint, cs.BankStations_LOB, cs.BankStations_ROB)
            point_index = 0
            reach_point_index = 0
            reach_point_address = -1
            ' No point lies strictly between the banks, so a new point is interpolated at the
            ' midpoint of the two bank stations and inserted at the right bank's index, where it
            ' becomes the thalweg. Example: banks at 20 and 30 with nothing between give station
            ' 25 at the elevation interpolated between them. Both bank stations must appear
            ' exactly in the elevation line for this step to succeed.
            If index_of_lowest_value < 0 Then
                Dim index_of_value_x_left As Integer = GetIndexOfValue_X(cs.ListOfXSElevLinePoint, cs.BankStations_LOB)
                Dim index_of_value_x_right As Integer = GetIndexOfValue_X(cs.ListOfXSElevLinePoint, cs.BankStations_ROB)
                x_cs = CSng((cs.ListOfXSElevLinePoint.Item(index_of_value_x_left).X + cs.ListOfXSElevLinePoint.Item(index_of_value_x_right).X) / 2)
                z_cs = GetElevationOnCrossSectionByStationing(cs.ListOfXSElevLinePoint, x_cs)
                Dim pt As New PointSingle
                pt.X = x_cs
                pt.Y = z_cs
                index_of_lowest_value = index_of_value_x_right
                cs.ListOfXSElevLinePoint.Insert(index_of_lowest_value, pt)
            End If
            ' x_cs and z_cs are the thalweg station and elevation used to place the section on the
            ' reach.
            x_cs = cs.ListOfXSElevLinePoint.Item(index_of_lowest_value).X
            z_cs = cs.ListOfXSElevLinePoint.Item(index_of_lowest_value).Y

            ' Without a file cut line one is made of three points: left end, thalweg on the reach
            ' and right end. The half-lengths are the station distances from the thalweg to each
            ' end of the elevation line, and the sign passed to GetPointOnPerpendicularLine
            ' selects the side.
            If cs.ListOfXSCutLinePoint.Count < 1 Then
                ' first - create cut line. cs is perpendicular to reach_point
                Dim length_half_left As Double = Math.Abs(x_cs - cs.ListOfXSElevLinePoint.Item(0).X)
                Dim length_half_right As Double = Math.Abs(cs.ListOfXSElevLinePoint.Item(cs.ListOfXSElevLinePoint.Count - 1).X - x_cs)

                ' At address 0 the thalweg sits on the first reach vertex and the direction comes
                ' from the second vertex; elsewhere the vertex index returned by
                ' GetPointOnPolylineFromDistance gives the direction.
                If cs_address_on_reach = 0 Then
                    ' cs is on the beggining of reach
                    point2 = New unEdPoint(list_of_reach_point.Item(0).X, list_of_reach_point.Item(0).Y, z_cs)
                    point1 = GetPointOnPerpendicularLine(list_of_reach_point.Item(1), point2, length_half_left)
                    point3 = GetPointOnPerpendicularLine(list_of_reach_point.Item(1), point2, (-1) * length_half_right)
                Else
                    point2 = GetPointOnPolylineFromDistance(list_of_reach_point, cs_address_on_reach, reach_point_index)
                    point2.Z = z_cs
                    point1 = GetPointOnPerpendicularLine(list_of_reach_point.Item(reach_point_index), point2, length_half_left)
                    point3 = GetPointOnPerpendicularLine(list_of_reach_point.Item(reach_point_index), point2, (-1) * length_half_right)
                End If
                point1.Z = cs.ListOfXSElevLinePoint.Item(0).Y
                point3.Z = cs.ListOfXSElevLinePoint.Item(cs.ListOfXSElevLinePoint.Count - 1).Y

                ' get reach address on cs
                reach_point_address = CSng(100 * (length_half_left / (length_half_left + length_half_right)))

                ' add points to the CS cut line
                cs.ListOfXSCutLinePoint.Add(point1)
                ' The three points become the stored cut line, so later station lookups for banks,
                ' levees and ineffective points use it.
                cs.ListOfXSCutLinePoint.Add(point2)
                cs.ListOfXSCutLinePoint.Add(point3)

                ' finaly construct full line of cs cols&elev line
                listCSPoint = CombineXSCutLineAndXSElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint)
            Else
                ' With a file cut line the thalweg's XY is found by mapping its station
                ' proportionally along that line.
                point2 = GetPointOnXSCutLineByStationingFromElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint, x_cs)

                ' finaly construct full line of cs cols&elev line
                listCSPoint = CombineXSCutLineAndXSElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint)

                ' find out if any intersection exits between reach and cs lines
                Dim listOfPoints As List(Of unEdPoint) = IntersectionOfTwoPolylines(list_of_reach_point, listCSPoint, True)
                ' The reach is made to pass through the thalweg: a reach vertex at the first
                ' intersection is updated through Copy with point2 and written back, otherwise
                ' point2 is inserted after the start of the reach segment within 0.01 of the
                ' intersection. CreateSegmentsOfReach later cuts the reach at these points.
                If Not listOfPoints Is Nothing AndAlso listOfPoints.Count > 0 Then
                    ' found out who of reach point is on intersection point
                    Dim ptIntrsct As New unEdPoint
                    reach_point_index = IsPointOnPolylineVertex(list_of_reach_point, listOfPoints(0))

                    If reach_point_index > -1 Then
                        ptIntrsct = list_of_reach_point.Item(reach_point_index)
                        ptIntrsct.Copy(point2)
                        list_of_reach_point.Item(reach_point_index) = ptIntrsct
                    Else
                        Dim distToLine As Double = 0
                        For i As Integer = 0 To list_of_reach_point.Count - 2
                            distToLine = PointToLineDistance(list_of_reach_point, i, listOfPoints(0), ptIntrsct)
                            If -0.01 < distToLine AndAlso distToLine < 0.01 Then
                                list_of_reach_point.Insert(i + 1, point2)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' A cross section that does not cross the reach is logged but still written
                    ' with its file cut line.
                    GlobalWriteError("unEdImportHecRas:ProcessCutAndElevationLinesOfCrossSection", New Exception("Intersection between reach and CS"), "")
                End If

                point1 = listCSPoint(0)
                point3 = listCSPoint(listCSPoint.Count - 1)
            End If


            ' pomocne pole, kde budou jednotlive body a jejich typy na profilu CS
            ' toto pole se pouzije pro atributy typu a drsnosti CS
            point_index = cs.ListOfXSElevLinePoint.Count - 1
            ' Type codes per elevation point; the i = 0 test runs first, so a thalweg on the first
            ' point keeps 101, and bank codes 3 and 4 overwrite entries further below.
            For i As Integer = 0 To point_index
                Dim cs_add_data As New structCSAddData
                cs_add_data.index = i
                cs_add_data.station = cs.ListOfXSElevLinePoint(i).X
                If i = 0 Then
                    cs_add_data.type = 101
                ElseIf i = index_of_lowest_value Then
                    cs_add_data.type = 2
                ElseIf i = point_index Then
                    cs_add_data.type = 102
                Else
                    cs_add_data.type = -1
                End If
                ListOfCSAddData.Add(cs_add_data)
            Next

            ' add joint feature - reach bank, reach thalweg, ... - point features
            reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, point2)
            ' Start and end joints get no address, so they are not linked to profil; the thalweg
            ' and the points below get their relative position along listCSPoint from
            ' GetRelativeAddressOfPointOnPolyline.
            AddJointFeature(point1, 101, reach_name, cs.Milage) ' start of cs
            AddJointFeature(point3, 102, reach_name, cs.Milage) ' end of cs
            AddJointFeature(point2, 2, reach_name, cs.Milage, reach_point_address) ' thalweg point on cs
            ' left bank
            point_index = GetIndexOfValue_X(cs.ListOfXSElevLinePoint, cs.BankStations_LOB)
            ' Bank joints reuse listCSPoint at the elevation-line index, which holds only while
            ' CombineXSCutLineAndXSElevationLine returns one point per elevation point in the same
            ' order.
            If point_index > -1 Then
                Dim ptLeftBank As unEdPoint = (New unEdPoint(listCSPoint(point_index).X, listCSPoint(point_index).Y, listCSPoint(point_index).Z))
                reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, ptLeftBank)
                AddJointFeature(ptLeftBank, 3, reach_name, cs.Milage, reach_point_address)

                Dim updated_CSAddData As structCSAddData = ListOfCSAddData(point_index)
                updated_CSAddData.type = 3
                ListOfCSAddData(point_index) = updated_CSAddData
            End If
            ' right bank
            point_index = GetIndexOfValue_X(cs.ListOfXSElevLinePoint, cs.BankStations_ROB)
            If point_index > -1 Then
                Dim ptRightBank As unEdPoint = (New unEdPoint(listCSPoint(point_index).X, listCSPoint(point_index).Y, listCSPoint(point_index).Z))
                reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, ptRightBank)
                AddJointFeature(ptRightBank, 4, reach_name, cs.Milage, reach_point_address)

                Dim updated_CSAddData As structCSAddData = ListOfCSAddData(point_index)
                updated_CSAddData.type = 4
                ListOfCSAddData(point_index) = updated_CSAddData
            End If
            ' left levee
            If Not cs.LeftLevee Is Nothing Then
                ' Levee points are placed by station along the cut line with the levee elevation
                ' as Z, SUB_TYPE 5 for the left side and 6 for the right.
                Dim ptLeftLevee As unEdPoint = GetPointOnXSCutLineByStationingFromElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint, cs.LeftLevee.X)
                ptLeftLevee.Z = cs.LeftLevee.Y
                reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, ptLeftLevee)
                AddJointFeature(ptLeftLevee, 5, reach_name, cs.Milage, reach_point_address)
            End If
            ' right levee
            If Not cs.RightLevee Is Nothing Then
                Dim ptRightLevee As unEdPoint = GetPointOnXSCutLineByStationingFromElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint, cs.RightLevee.X)
                ptRightLevee.Z = cs.RightLevee.Y
                reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, ptRightLevee)
                AddJointFeature(ptRightLevee, 6, reach_name, cs.Milage, reach_point_address)
            End If
            ' ineffective sections
            If cs.ListOfElevIneffective.Count > 0 Then
                For i As Integer = 0 To cs.ListOfElevIneffective.Count - 1
                    Dim ptIneffective As unEdPoint = GetPointOnXSCutLineByStationingFromElevationLine(cs.ListOfXSCutLinePoint, cs.ListOfXSElevLinePoint, cs.ListOfElevIneffective(i).X)
                    ptIneffective.Z = cs.ListOfElevIneffective(i).Y
                    reach_point_address = GetRelativeAddressOfPointOnPolyline(listCSPoint, ptIneffective)
                    ' Ineffective points at or left of the left bank become SUB_TYPE 7 and those
                    ' at or right of the right bank SUB_TYPE 8; points between the banks create no
                    ' joint.
                    If cs.ListOfElevIneffective(i).X <= cs.BankStations_LOB Then
                        ' bod lezi vlevo od brehove cary vlevo
                        AddJointFeature(ptIneffective, 7, reach_name, cs.Milage, reach_point_address)
                    ElseIf cs.BankStations_ROB <= cs.ListOfElevIneffective(i).X Then
                        ' bod lezi vpravo od brehove cary vpravo
                        AddJointFeature(ptIneffective, 8, reach_name, cs.Milage, reach_point_address)
                    End If
                Next
            End If
            ' roughness
            If cs.ListOfElevRough Is Nothing = False AndAlso cs.ListOfElevRough.Count > 0 Then
                ' A closing roughness point one unit past the last station, with the last
                ' roughness value, lets every station fall into some half-open interval from X(j)
                ' to X(j+1). Example: roughness 0.05 at 0, 0.035 at 20 and 0.05 at 40 give station
                ' 25 the value 0.035 and station 40 the value 0.05. The added point stays in
                ' cs.ListOfElevRough because the list is shared.
                point_index = ListOfCSAddData.Count - 1
                Dim updated_CSAddData As structCSAddData
                Dim lastRoughPoint_index As Integer = cs.ListOfElevRough.Count - 1
                Dim ptRough As New PointSingle
                ptRough.X = ListOfCSAddData.Item(point_index).station + 1
                ptRough.Y = cs.ListOfElevRough(lastRoughPoint_index).Y
                cs.ListOfElevRough.Add(ptRough)
                For i As Integer = 0 To point_index
                    updated_CSAddData = ListOfCSAddData(i)
                    For j As Integer = 0 To lastRoughPoint_index
                        ' The first interval containing the station wins; stations before the
                        ' first roughness point match none and keep 0.
                        If cs.ListOfElevRough(j).X <= updated_CSAddData.station AndAlso updated_CSAddData.station < cs.ListOfElevRough(j + 1).X Then
                            updated_CSAddData.roughness = cs.ListOfElevRough(j).Y
                            Exit For
                        End If
                    Next
                    ListOfCSAddData(i) = updated_CSAddData
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ProcessCutAndElevationLinesOfCrossSection", ex, "")
        End Try
        Return listCSPoint
    End Function

    ''' <summary>
    ''' Adds one point to the stycnik table with the feature's ID after FeatureAdd plus '.' plus
    ''' milage, the given SUB_TYPE, reach name and milage. A non-negative address_on_cs links it to
    ''' profil under the key reach_name.milage with that address, which AdjustReachAndObjectsUnEdIDs
    ''' later rebuilds from the matching profil feature; the default -1 adds no link.
    ''' </summary>
    Private Sub AddJointFeature(ByVal p As unEdPoint, ByVal sub_type As Integer, ByVal reach_name As String, ByVal milage As Single, Optional ByVal address_on_cs As Single = -1)
        Try
            Dim listOfPoints As New List(Of unEdPoint)
            listOfPoints.Add(p)

            Dim Graphic As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, listOfPoints)
            Dim Style As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(Graphic.Type)
            Dim Feature As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(Graphic)
            Feature.Style = Style
            unEdService.Tables("stycnik").FeatureAdd(Feature)

            If Feature Is Nothing = False Then
                ' Set UnEdID
                Feature.sellaTiaID = String.Format("{0}.{1}", Feature.sellaTiaID, milage)

                ' Set Attributes
                Feature.DataRow.Item("SUB_TYPE") = sub_type

                ' Set To Feature Connection
                If address_on_cs >= 0 Then
                    ' The key uses the reach name with spaces, as received, while profil features
                    ' store the name without spaces.
                    Feature.ToConnection = objFactory.GetNewFeatureConnection("profil", String.Format("{0}.{1}", reach_name, milage), address_on_cs)
                End If
                Feature.DataRow.Item("DATUM") = Date.Now
                Feature.DataRow.Item("usek_toku_id") = reach_name
                Feature.DataRow.Item("staniceni") = milage
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AddJointFeature", ex, "")
        End Try
    End Sub

#End Region

#Region "REACH SEGMENTS DATA PROCESSING"

    ''' <summary>
    ''' Cuts the reach polyline into segment_toku features between consecutive thalweg joints
    ''' (SUB_TYPE 2) of this reach, highest milage first. A leading piece from the reach start to
    ''' the first thalweg and a trailing piece from the last thalweg to the reach end are added only
    ''' when longer than 0.01, connecting to any joint at the reach endpoint. At least two vertices
    ''' and two thalweg joints are required.
    ''' </summary>
    Private Sub CreateSegmentsOfReach(ByVal reach As structReach)
        Try
            If Not reach.ListOfReachPoints Is Nothing AndAlso reach.ListOfReachPoints.Count > 1 Then
                ' Matches the reach name with spaces, as AddJointFeature stored it.
                Dim SqlWhere As String = String.Format("ENABLED=True and SUB_TYPE={0} and usek_toku_id='{1}'", 2, reach.ReachName.Replace("'", "''"))
                Dim listOfCSFS As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("stycnik").SelectFeatures(SqlWhere)
                If Not listOfCSFS Is Nothing AndAlso listOfCSFS.Count > 1 Then
                    listOfCSFS.Sort(AddressOf CompareFeaturesByAttributeMilage)
                    listOfCSFS.Reverse()

                    Dim listCSFPoint As List(Of unEdPoint) = Nothing
                    Dim minDistance As Double = 0.01 ' meter

                    ' reach.ListOfReachPoints.Count > 1: reach je definovan polylajnou o alespon 2 bodech
                    ' listOfCSFS.Count > 1: reach ma alespon 2 profily, kdyz je jich mene, nesmysl je vytvaret segmenty
                    ' fce CompareFeaturesByAttributeMilage zjisti hodnoty atributu staniceni profilu a podle nich
                    ' prerovna kolekci listOfCSFS

                    ' reach.ListOfReachPoints.Item(0): pocatecni bod reache
                    ' listOfCSFS.Item(0).GraphicObject.Vertexes(0): od ktereho bodu se ma vytvorit usek
                    If PointToPointDistance(reach.ListOfReachPoints.Item(0), listOfCSFS.Item(0).GraphicObject.Vertexes(0)) > minDistance Then
                        ' Pieces with fewer than two points are not written, so a thalweg lying on
                        ' the reach start adds no leading segment.
                        listCSFPoint = GetPartOfPolyline(reach.ListOfReachPoints, reach.ListOfReachPoints.Item(0), listOfCSFS.Item(0).GraphicObject.Vertexes(0))
                        If listCSFPoint.Count > 1 Then
                            Dim jointFrom As sellaTia.TypeLib.IFeature = GetClosestJointFeature(reach.ListOfReachPoints(0))
                            AddSegmentFeature(reach.ReachName, listCSFPoint, jointFrom, listOfCSFS.Item(0))
                        End If
                    End If

                    ' Each interior segment runs from the higher-milage thalweg joint to the next
                    ' lower one; AddBridgeFeature relies on this direction when it looks segments
                    ' up.
                    For i As Integer = 0 To listOfCSFS.Count - 2
                        listCSFPoint = GetPartOfPolyline(reach.ListOfReachPoints, listOfCSFS.Item(i).GraphicObject.Vertexes(0), listOfCSFS.Item(i + 1).GraphicObject.Vertexes(0))
                        If listCSFPoint.Count > 1 Then
                            AddSegmentFeature(reach.ReachName, listCSFPoint, listOfCSFS.Item(i), listOfCSFS.Item(i + 1))
                        End If
                    Next

                    If PointToPointDistance(reach.ListOfReachPoints.Item(reach.ListOfReachPoints.Count - 1), listOfCSFS.Item(listOfCSFS.Count - 1).GraphicObject.Vertexes(0)) > minDistance Then
                        listCSFPoint = GetPartOfPolyline(reach.ListOfReachPoints, listOfCSFS.Item(listOfCSFS.Count - 1).GraphicObject.Vertexes(0), reach.ListOfReachPoints.Item(reach.ListOfReachPoints.Count - 1))
                        If listCSFPoint.Count > 1 Then
                            Dim jointTo As sellaTia.TypeLib.IFeature = GetClosestJointFeature(reach.ListOfReachPoints.Item(reach.ListOfReachPoints.Count - 1))
                            AddSegmentFeature(reach.ReachName, listCSFPoint, listOfCSFS.Item(listOfCSFS.Count - 1), jointTo)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:CreateSegmentsOfReach", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one segment line whose ID is the feature's ID after FeatureAdd plus '.' plus the reach
    ''' name without spaces, so all segments of a reach share that suffix; usek_toku_id is later
    ''' replaced by AdjustReachAndObjectsUnEdIDs. A missing joint leaves that connection unset.
    ''' </summary>
    Private Sub AddSegmentFeature(ByVal reach_name As String, ByVal points As List(Of unEdPoint), ByVal from_joint As sellaTia.TypeLib.IFeature, ByVal to_joint As sellaTia.TypeLib.IFeature)
        Try
            Dim Graphic As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, points)
            Dim Style As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(Graphic.Type)
            Dim Feature As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(Graphic)
            Feature.Style = Style

            unEdService.Tables("segment_toku").FeatureAdd(Feature)
            If Feature Is Nothing = False Then
                If reach_name.Contains(" ") Then
                    reach_name = reach_name.Replace(" ", "")
                End If

                ' Set UnEdID
                Feature.sellaTiaID = String.Format("{0}.{1}", Feature.sellaTiaID, reach_name)

                ' Set Attributes
                Feature.DataRow.Item("SUB_TYPE") = -1 ' -1 = standard reach segment

                ' Set From and To Feature Connections
                If Not from_joint Is Nothing Then
                    Feature.FromConnection = objFactory.GetNewFeatureConnection("stycnik", from_joint.sellaTiaID)
                End If
                If Not to_joint Is Nothing Then
                    Feature.ToConnection = objFactory.GetNewFeatureConnection("stycnik", to_joint.sellaTiaID)
                End If

                Feature.DataRow.Item("DATUM") = Date.Now
                Feature.DataRow.Item("usek_toku_id") = reach_name
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AddSegmentFeature", ex, "")
        End Try
    End Sub

#End Region

#Region "OBJECTS DATA PROCESSING"

    ''' <summary>
    ''' Places bridges between thalweg joints. Joints are sorted ascending by staniceni, and a
    ''' bridge whose milage lies strictly between two neighbours is added on the segment joining
    ''' them; a bridge exactly at a cross-section milage, or outside their range, creates nothing.
    ''' At least two thalweg joints are needed.
    ''' </summary>
    Private Sub ProcessAllObjectsOfReach(ByVal reach As structReach)
        Try
            Dim strSQLWhere As String = String.Format("ENABLED=True and SUB_TYPE={0} and usek_toku_id='{1}'", 2, reach.ReachName.Replace("'", "''"))
            Dim listOfCSFS As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("stycnik").SelectFeatures(strSQLWhere)
            If Not listOfCSFS Is Nothing AndAlso listOfCSFS.Count > 1 Then
                listOfCSFS.Sort(AddressOf CompareFeaturesByAttributeMilage)
                Dim listCSFSMilage As New List(Of Single)
                For i As Integer = 0 To listOfCSFS.Count - 1
                    listCSFSMilage.Add(CSng(listOfCSFS(i).DataRow.Item("staniceni")))
                Next

                If reach.ListOfBridges.Count > 0 Then
                    For i As Integer = 0 To reach.ListOfBridges.Count - 1
                        For j As Integer = 0 To listCSFSMilage.Count - 2
                            If listCSFSMilage(j) < reach.ListOfBridges(i).Milage AndAlso reach.ListOfBridges(i).Milage < listCSFSMilage(j + 1) Then
                                ' The lower-milage joint is passed as downstream and the higher
                                ' one as upstream, matching the direction CreateSegmentsOfReach
                                ' gives the segment.
                                AddBridgeFeature(reach.ListOfBridges(i), reach.ReachName, listOfCSFS(j), listOfCSFS(j + 1))
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:ProcessAllCrossSectionsOfReach", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the single segment from the upstream to the downstream thalweg joint, places the
    ''' bridge point at the upstream distance plus half the deck width from the segment start, and
    ''' stores the deck outlines as WKB polygons. Example: distance 20 and width 10 put the point 25
    ''' along the segment; on a segment 100 long the connection address is 25. Zero or several
    ''' matching segments create no bridge.
    ''' </summary>
    Private Sub AddBridgeFeature(ByVal bridge As structBridge, ByVal reach_name As String, ByVal dwnstr_center As sellaTia.TypeLib.IFeature, ByVal upstr_center As sellaTia.TypeLib.IFeature)
        Try
            Dim sqlWhere As String
            ' Segments still carry the reach name without spaces here, since
            ' AdjustReachAndObjectsUnEdIDs runs only after all bridges of the reach.
            sqlWhere = String.Format("ENABLED=True and usek_toku_id='{0}' and FROM_FEATURE_ID='{1}' and To_FEATURE_ID='{2}'", reach_name.Replace(" ", "").Replace("'", "''"), upstr_center.sellaTiaID.Replace("'", "''"), dwnstr_center.sellaTiaID.Replace("'", "''"))
            Dim arrSegm As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("segment_toku").SelectFeatures(sqlWhere)
            If Not arrSegm Is Nothing AndAlso arrSegm.Count = 1 Then
                Dim length_upstr As Double = bridge.UpsreamDistance + bridge.DeckWidth / 2
                Dim pt_index As Integer = -1
                Dim pt As unEdPoint = GetPointOnPolylineFromDistance(arrSegm(0).GraphicObject.Vertexes, length_upstr, pt_index)

                Dim listOfPoints As New List(Of unEdPoint)
                listOfPoints.Add(pt)
                Dim Graphic As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, listOfPoints)
                Dim Style As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(Graphic.Type)
                Dim Feature As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(Graphic)
                Feature.Style = Style
                unEdService.Tables("most").FeatureAdd(Feature)

                If Feature Is Nothing = False Then
                    ' Set UnEdID
                    Feature.sellaTiaID = String.Format("{0}.{1}", Feature.sellaTiaID, bridge.Milage)

                    ' Set Attributes
                    Feature.DataRow.Item("SUB_TYPE") = -1 '-1 = bridge

                    ' Set To Feature Connection
                    Dim length_segm As Double = LengthOfPolyline(arrSegm(0).GraphicObject.Vertexes)
                    ' The distance becomes a percentage of the segment length for the connection
                    ' address.
                    length_upstr = 100 * (length_upstr / length_segm)
                    Feature.ToConnection = objFactory.GetNewFeatureConnection("segment_toku", arrSegm(0).sellaTiaID, CSng(length_upstr))

                    Feature.DataRow.Item("DATUM") = Date.Now
                    Feature.DataRow.Item("usek_toku_id") = reach_name
                    Feature.DataRow.Item("staniceni") = bridge.Milage
                    Feature.DataRow.Item("popis") = bridge.Description
                    Feature.DataRow.Item("sirka") = bridge.DeckWidth

                    ' Each outline becomes one array pair, upstream face first and downstream face
                    ' into the second column.
                    Dim pt_count As Integer = bridge.ListOfUpstrDeckChordPoints.Count - 1
                    Dim list_x(pt_count) As Double
                    Dim list_y(pt_count) As Double
                    For i As Integer = 0 To pt_count
                        list_x(i) = bridge.ListOfUpstrDeckChordPoints(i).X
                        list_y(i) = bridge.ListOfUpstrDeckChordPoints(i).Y
                    Next
                    Dim byteBufferSize As Integer = 9 + (4 + list_x.Length * 16) 'byte + int32 + int32 + n x (double + double)
                    Dim byteBuffer(byteBufferSize - 1) As Byte
                    Dim pos As Integer = 0
                    SetWKBPolygonToByteArray(list_x, list_y, pos, byteBuffer)
                    Feature.DataRow.Item("data_horni_konstrukce") = byteBuffer

                    pt_count = bridge.ListOfDwnstrDeckChordPoints.Count - 1
                    ReDim list_x(pt_count)
                    ReDim list_y(pt_count)
                    For i As Integer = 0 To pt_count
                        list_x(i) = bridge.ListOfDwnstrDeckChordPoints(i).X
                        list_y(i) = bridge.ListOfDwnstrDeckChordPoints(i).Y
                    Next
                    byteBufferSize = 9 + (4 + list_x.Length * 16) 'byte + int32 + int32 + n x (double + double)
                    ReDim byteBuffer(byteBufferSize - 1)
                    pos = 0
                    SetWKBPolygonToByteArray(list_x, list_y, pos, byteBuffer)
                    Feature.DataRow.Item("data_dolni_konstrukce") = byteBuffer
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AddBridgeFeature", ex, "")
        End Try
    End Sub

#End Region

#Region "REACH AND CROSS SECTION SCHEMA TO REAL WORLD COORDINATES"

    ''' <summary>
    ''' Index of the first point with the minimum Y over the whole list, 0 when all are equal; an
    ''' empty list throws, which is logged, and -1 is returned.
    ''' </summary>
    Private Function GetIndexOfLowestValue_Y(ByVal list_of_points As List(Of PointSingle)) As Integer
        Dim value As Integer = -1
        Try
            Dim low_y As Single = list_of_points.Item(0).Y
            value = 0
            For i As Integer = 0 To list_of_points.Count - 1
                If low_y > list_of_points.Item(i).Y Then
                    low_y = list_of_points.Item(i).Y
                    value = i
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetIndexOfLowestValue_Y", ex, "")
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Index of the first lowest point with X strictly between min_x and max_x, so points at the
    ''' bank stations themselves are excluded; returns -1 when no point lies inside.
    ''' </summary>
    Private Function GetIndexOfLowestValue_Y(ByVal list_of_points As List(Of PointSingle), ByVal min_x As Single, ByVal max_x As Single) As Integer
        Dim value As Integer = -1
        Try
            Dim low_y As Single = Single.MaxValue
            For i As Integer = 0 To list_of_points.Count - 1
                If min_x < list_of_points.Item(i).X AndAlso list_of_points.Item(i).X < max_x AndAlso low_y > list_of_points.Item(i).Y Then
                    low_y = list_of_points.Item(i).Y
                    value = i
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetIndexOfLowestValue_Y", ex, "")
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Exact Single equality, so the station must match a stored value bit for bit; returns -1 when
    ''' absent.
    ''' </summary>
    Private Function GetIndexOfValue_X(ByVal list_of_points As List(Of PointSingle), ByVal x_value As Single) As Integer
        Try
            For i As Integer = 0 To list_of_points.Count - 1
                If x_value = list_of_points.Item(i).X Then
                    Return i
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetIndexOfValue_X", ex, "")
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Linear interpolation of elevation at a station; elev_diff holds the station difference and
    ''' stat_diff the elevation difference. Example: (10, 100) and (20, 90) at station 14 give 100 +
    ''' (-10 / 10) * 4 = 96. An exact station returns its elevation; a station outside the range or
    ''' on a zero-width interval returns 0.
    ''' </summary>
    Private Function GetElevationOnCrossSectionByStationing(ByVal list_of_cs_points As List(Of PointSingle), ByVal stationing As Single) As Single
        Try
            Dim index_of_last_point As Integer = list_of_cs_points.Count - 1
            If (list_of_cs_points.Item(0).X <= stationing AndAlso stationing <= list_of_cs_points.Item(index_of_last_point).X) Then
                For i As Integer = 0 To index_of_last_point
                    If list_of_cs_points.Item(i).X = stationing Then
                        ' chainage exists in list and we know elevation
                        Return list_of_cs_points.Item(i).Y
                    ElseIf i >= index_of_last_point Then
                        Exit For
                    ElseIf stationing < list_of_cs_points.Item(i + 1).X Then
                        ' chainage is between value[i] and value[i+1]
                        Dim elev_diff As Double = list_of_cs_points.Item(i + 1).X - list_of_cs_points.Item(i).X
                        If elev_diff <> 0 Then
                            Dim stat_diff As Single = list_of_cs_points(i + 1).Y - list_of_cs_points(i).Y
                            stationing = stationing - list_of_cs_points(i).X
                            Return list_of_cs_points.Item(i).Y + (stat_diff / elev_diff) * stationing
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetElevationOnCrossSectionByStationing", ex, "")
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Estimates one factor that turns schematic XY into meters, then rescales every reach, cut
    ''' line and junction. A first guess is the first cross section's station width over its
    ''' cut-line length; if that is still 1, the first reach's summed center lengths over its
    ''' polyline length. When a starting reach is found, the downstream walk below replaces both.
    ''' Every reach needs a cross section here, otherwise the indexing throws, is logged and nothing
    ''' is rescaled.
    ''' </summary>
    Private Sub AdjustXYCoordinatesFromSchemaToRealWorld(ByRef ListOfReaches As List(Of structReach), ByRef ListOfJuctions As List(Of structJunction))
        Try
            If ListOfReaches.Count > 0 Then
                Dim schema_to_real_world As Double = 1
                If ListOfReaches(0).ListOfCrossSections.Count > 0 AndAlso ListOfReaches(0).ListOfCrossSections(0).ListOfXSCutLinePoint.Count > 0 Then
                    With ListOfReaches(0).ListOfCrossSections(0)
                        Dim cs_width As Double = LengthOfPolyline(.ListOfXSCutLinePoint)
                        schema_to_real_world = (.ListOfXSElevLinePoint(.ListOfXSElevLinePoint.Count - 1).X - .ListOfXSElevLinePoint(0).X) / cs_width
                    End With
                End If
                If schema_to_real_world = 1 AndAlso ListOfReaches(0).ListOfReachPoints.Count > 0 AndAlso ListOfReaches(0).ListOfCrossSections.Count > 0 Then
                    Dim reach_length As Double = LengthOfPolyline(ListOfReaches(0).ListOfReachPoints)
                    Dim profiles_length As Double = 0
                    For i As Integer = 0 To ListOfReaches(0).ListOfCrossSections.Count - 1
                        profiles_length += ListOfReaches(0).ListOfCrossSections(i).DwnstrReachLength_Center
                    Next
                    schema_to_real_world = profiles_length / reach_length
                End If

                ' find out biggest milage and its reach index
                Dim milage As Double = -1000000
                Dim reach_index As Integer = -1
                Dim cs_index As Integer = 0
                ' Both the first and the last cross section of each reach are checked; as the
                ' lists are sorted highest first, the first normally holds the reach maximum.
                For i As Integer = 0 To ListOfReaches.Count - 1
                    If ListOfReaches(i).ListOfCrossSections(0).Milage > milage Then
                        milage = ListOfReaches(i).ListOfCrossSections(0).Milage
                        reach_index = i
                    End If
                    cs_index = ListOfReaches(i).ListOfCrossSections.Count - 1
                    If ListOfReaches(i).ListOfCrossSections(cs_index).Milage > milage Then
                        milage = ListOfReaches(i).ListOfCrossSections(cs_index).Milage
                        reach_index = i
                    End If
                Next
                ' from reach with biggest milage, construct way to most downstream reach
                ' compute lengths of profiles and reaches along this way
                If reach_index > -1 Then
                    ' Walks downstream from the highest-milage reach: each reach adds the center
                    ' lengths of all but its last cross section and its polyline length, then a
                    ' junction leads on, preferring a reach on the same river. Crossing adds the
                    ' junction length; at the end the last section's own length is added. At most
                    ' one pass per reach. Example: one reach with lengths 100, 150 and 80 and a
                    ' polyline 33 long gives 330 / 33 = 10.
                    Dim j As Integer = reach_index
                    Dim cs_count As Integer
                    Dim profiles_length As Double = 0
                    Dim reaches_length As Double = 0
                    Dim junction_length As Double = 0
                    Dim river_name As String = String.Empty
                    For i As Integer = 0 To ListOfReaches.Count - 1
                        With ListOfReaches(j)
                            cs_count = .ListOfCrossSections.Count - 1
                            For k As Integer = 0 To cs_count
                                If k <> cs_count Then
                                    profiles_length += .ListOfCrossSections(k).DwnstrReachLength_Center
                                End If
                            Next
                            reaches_length += LengthOfPolyline(.ListOfReachPoints)
                            reach_index = GetNextIndexOfReachByJunction(j, ListOfReaches, ListOfJuctions, junction_length, True)
                            If reach_index < 0 Then
                                reach_index = GetNextIndexOfReachByJunction(j, ListOfReaches, ListOfJuctions, junction_length, False)
                            End If
                            If reach_index < 0 Then
                                profiles_length += ListOfReaches(j).ListOfCrossSections(cs_count).DwnstrReachLength_Center
                                Exit For
                            Else
                                profiles_length += junction_length
                                j = reach_index
                            End If

                        End With
                    Next
                    schema_to_real_world = profiles_length / reaches_length
                End If

                ' Scaling runs once with whichever factor survived, after all reaches and
                ' junctions were parsed.
                RecomputeXYCoordinatesFromSchemaToRealWorld(schema_to_real_world, ListOfReaches, ListOfJuctions)

            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:AdjustXYCoordinatesFromSchemaToRealWorld", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the first reach that a junction length entry leads to from the current
    ''' reach, matching river and reach names exactly, and sets junction_length to that entry's
    ''' length. With TryToKeepRiverName only targets on the current river count. Returns -1 and
    ''' leaves junction_length unchanged when nothing matches.
    ''' </summary>
    Private Function GetNextIndexOfReachByJunction(ByVal ActualReachIndex As Integer, ByVal ListOfReaches As List(Of structReach), ByVal ListOfJuctions As List(Of structJunction), ByRef junction_length As Double, Optional ByVal TryToKeepRiverName As Boolean = False) As Integer
        Try
            Dim reach_count As Integer = ListOfReaches.Count - 1
            Dim junc_count As Integer = ListOfJuctions.Count - 1
            Dim lenth_count As Integer

            For i As Integer = 0 To junc_count
                lenth_count = ListOfJuctions(i).ListOfLengths.Count - 1
                For j As Integer = 0 To lenth_count
                    If String.Equals(ListOfJuctions(i).ListOfLengths(j).From_RiverName, ListOfReaches(ActualReachIndex).RiverName) _
                        AndAlso _
                        String.Equals(ListOfJuctions(i).ListOfLengths(j).From_ReachName, ListOfReaches(ActualReachIndex).ReachName) Then
                        If TryToKeepRiverName Then
                            For k As Integer = 0 To reach_count
                                If String.Equals(ListOfReaches(k).RiverName, ListOfJuctions(i).ListOfLengths(j).To_RiverName) _
                                    AndAlso _
                                    String.Equals(ListOfReaches(k).ReachName, ListOfJuctions(i).ListOfLengths(j).To_ReachName) _
                                     AndAlso _
                                   String.Equals(ListOfReaches(k).RiverName, ListOfReaches(ActualReachIndex).RiverName) Then
                                    junction_length = ListOfJuctions(i).ListOfLengths(j).JunctionLength
                                    Return k
                                End If
                            Next
                        Else
                            For k As Integer = 0 To reach_count
                                If String.Equals(ListOfReaches(k).RiverName, ListOfJuctions(i).ListOfLengths(j).To_RiverName) _
                                    AndAlso _
                                    String.Equals(ListOfReaches(k).ReachName, ListOfJuctions(i).ListOfLengths(j).To_ReachName) Then
                                    junction_length = ListOfJuctions(i).ListOfLengths(j).JunctionLength
                                    Return k
                                End If
                            Next
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetNextIndexOfReachByJunction", ex, "")
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Multiplies X and Y of reach vertices, cut-line points and junction locations by the factor;
    ''' stations, elevations and lengths are left as they are because they are already distances in
    ''' meters. A missing junction location becomes a new point before scaling.
    ''' </summary>
    Private Sub RecomputeXYCoordinatesFromSchemaToRealWorld(ByVal schema_to_real_world As Double, ByRef ListOfReaches As List(Of structReach), ByRef ListOfJuctions As List(Of structJunction))
        Try
            Dim pt As unEdPoint
            For i As Integer = 0 To ListOfReaches.Count - 1
                If ListOfReaches(i).ListOfReachPoints.Count > 0 Then
                    For j As Integer = 0 To ListOfReaches(i).ListOfReachPoints.Count - 1
                        pt = ListOfReaches(i).ListOfReachPoints(j)
                        pt.X *= schema_to_real_world
                        pt.Y *= schema_to_real_world
                        ListOfReaches(i).ListOfReachPoints(j) = pt
                    Next
                End If
                If ListOfReaches(i).ListOfCrossSections.Count > 0 Then
                    For j As Integer = 0 To ListOfReaches(i).ListOfCrossSections.Count - 1
                        If ListOfReaches(i).ListOfCrossSections(j).ListOfXSCutLinePoint.Count > 0 Then
                            For k As Integer = 0 To ListOfReaches(i).ListOfCrossSections(j).ListOfXSCutLinePoint.Count - 1
                                pt = ListOfReaches(i).ListOfCrossSections(j).ListOfXSCutLinePoint(k)
                                pt.X *= schema_to_real_world
                                pt.Y *= schema_to_real_world
                                ListOfReaches(i).ListOfCrossSections(j).ListOfXSCutLinePoint(k) = pt
                            Next
                        End If
                    Next
                End If
            Next
            If ListOfJuctions.Count > 0 Then
                Dim jc As structJunction
                For i As Integer = 0 To ListOfJuctions.Count - 1
                    jc = ListOfJuctions(i)
                    If jc.Location Is Nothing Then
                        jc.Location = New unEdPoint
                    End If
                    jc.Location.X *= schema_to_real_world
                    jc.Location.Y *= schema_to_real_world
                    ListOfJuctions(i) = jc
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:RecomputeXYCoordinatesFromSchemaToRealWorld", ex, "")
        End Try
    End Sub

    Private Function CombineXSCutLineAndXSElevationLine(ByVal cut_line As List(Of unEdPoint), ByVal elevation_line As List(Of PointSingle)) As List(Of unEdPoint)
        Dim value As New List(Of unEdPoint)
        Try
            Dim xs_width_from_elev_line As Double
            Dim xs_width_from_cut_line As Double
            Dim coefficient As Double
            Dim number_of_elev_line_points As Integer = elevation_line.Count - 1
            Dim point_index As Integer
            Dim point_on_cut_line As unEdPoint
            Dim x_value_from_cut_line As Double
            Dim total_diff_x_along_elevation_poins As Double

            xs_width_from_cut_line = LengthOfPolyline(cut_line)
            x_value_from_cut_line = elevation_line.Item(0).X
            total_diff_x_along_elevation_poins = elevation_line.Item(number_of_elev_line_points).X - x_value_from_cut_line
            xs_width_from_elev_line = total_diff_x_along_elevation_poins
            coefficient = xs_width_from_cut_line / xs_width_from_elev_line

            For i As Integer = 0 To number_of_elev_line_points
                If i = 0 Then
                    value.Add(New unEdPoint(cut_line(0).X, cut_line(0).Y, elevation_line(0).Y))
                ElseIf i = number_of_elev_line_points Then
                    value.Add(New unEdPoint(cut_line(cut_line.Count - 1).X, cut_line(cut_line.Count - 1).Y, elevation_line(number_of_elev_line_points).Y))
                Else
                    point_on_cut_line = GetPointOnPolylineFromDistance(cut_line, (elevation_line.Item(i).X - x_value_from_cut_line) * coefficient, point_index)
                    If Not point_on_cut_line Is Nothing Then
                        point_on_cut_line.Z = elevation_line.Item(i).Y
                        value.Add(point_on_cut_line)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:CombineXSCutLineAndXSElevationLine", ex, "")
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Same station-to-distance mapping as CombineXSCutLineAndXSElevationLine for a single station;
    ''' Z is left for the caller to set. On an exception the new point created at the start is
    ''' returned.
    ''' </summary>
    Private Function GetPointOnXSCutLineByStationingFromElevationLine(ByVal cut_line As List(Of unEdPoint), ByVal elevation_line As List(Of PointSingle), ByVal stationing As Single) As unEdPoint
        Dim value As New unEdPoint
        Try
            Dim xs_width_from_elev_line As Double
            Dim xs_width_from_cut_line As Double
            Dim coefficient As Double
            Dim point_index As Integer
            Dim diff_x_from_elev_line As Single
            Dim number_of_elev_line_points As Integer = elevation_line.Count - 1
            Dim x_value_from_cut_line As Single
            Dim total_diff_x_along_elevation_poins As Single

            xs_width_from_cut_line = LengthOfPolyline(cut_line)
            x_value_from_cut_line = elevation_line.Item(0).X
            total_diff_x_along_elevation_poins = elevation_line.Item(number_of_elev_line_points).X - x_value_from_cut_line
            xs_width_from_elev_line = total_diff_x_along_elevation_poins
            coefficient = xs_width_from_cut_line / xs_width_from_elev_line

            diff_x_from_elev_line = stationing - x_value_from_cut_line
            value = GetPointOnPolylineFromDistance(cut_line, diff_x_from_elev_line * coefficient, point_index)
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetPointOnXSCutLineByStationingFromElevationLine", ex, "")
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Returns the first enabled stycnik feature whose first vertex lies within 0.01 of p, not
    ''' necessarily the nearest one; the whole table is selected on each call, and Nothing is
    ''' returned when none qualifies.
    ''' </summary>
    Private Function GetClosestJointFeature(ByVal p As unEdPoint) As sellaTia.TypeLib.IFeature
        Try
            Dim listOfJointFeature As List(Of sellaTia.TypeLib.IFeature) = unEdService.Tables("stycnik").SelectFeatures("ENABLED=True")
            If Not listOfJointFeature Is Nothing AndAlso listOfJointFeature.Count > 0 Then
                Dim minDistance As Double = 0.01 ' meter
                For i As Integer = 0 To listOfJointFeature.Count - 1
                    If PointToPointDistance(listOfJointFeature.Item(i).GraphicObject.Vertex(0), p) < minDistance Then
                        Return listOfJointFeature.Item(i)
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:GetClosestJointFeature", ex, "")
        End Try
        Return Nothing
    End Function

#End Region

#Region "SORTING CROSS SECTIONS AND FEATURES ACCORDING MILAGE"

    ''' <summary>
    ''' Ascending by milage; ReadHecRasGeometry_Reach reverses the sorted list to get highest first.
    ''' </summary>
    Private Function CompareCrosSectionsByMilage(ByVal p1 As structCrosSection, ByVal p2 As structCrosSection) As Integer
        'porovnani milazi profilu
        'vraci 0 - pokud jsou stejna miliz
        '1 - pokud p1 je vetsi milaz
        '-1 - pokud p2 je vetsi milaz
        Return p1.Milage.CompareTo(p2.Milage)
    End Function

    ''' <summary>
    ''' Orders features ascending by staniceni; a DBNull value counts as 0, so such features sort
    ''' with milage 0.
    ''' </summary>
    Private Function CompareFeaturesByAttributeMilage(ByVal f1 As sellaTia.TypeLib.IFeature, ByVal f2 As sellaTia.TypeLib.IFeature) As Integer
        Dim M1 As Single = 0.0F
        If f1.DataRow.Item("staniceni").GetType Is GetType(DBNull) = False Then
            M1 = f1.DataRow.Item("staniceni")
        End If
        Dim M2 As Single = 0.0F
        If f2.DataRow.Item("staniceni").GetType Is GetType(DBNull) = False Then
            M2 = f2.DataRow.Item("staniceni")
        End If
        Return M1.CompareTo(M2)
    End Function

#End Region

    ''' <summary>
    ''' Builds a closed outline: high chord points from left to right, then low chord points from
    ''' right to left. Example: stations 0 and 10, high 5 and 5, low 3 and 3 give (0,5), (10,5),
    ''' (10,3), (0,3). Both chord lists must be at least as long as stationings; feet are converted
    ''' here because the bridge reader leaves the values as read.
    ''' </summary>
    Private Function CreateRegionFromStationingHighLowChord(ByVal stationings As List(Of Single), ByVal high_chords As List(Of Single), ByVal low_chords As List(Of Single)) As List(Of PointSingle)
        Dim listOfRegionPoints As New List(Of PointSingle)
        Try
            Dim last_index As Integer = stationings.Count - 1
            For i As Integer = 0 To last_index
                Dim pt As New PointSingle
                pt.X = stationings(i)
                pt.Y = high_chords(i)
                If SI_Units = False Then
                    pt.X *= feet_to_meter
                    pt.Y *= feet_to_meter
                End If
                listOfRegionPoints.Add(pt)
            Next
            For i As Integer = last_index To 0 Step -1
                Dim pt As New PointSingle
                pt.X = stationings(i)
                pt.Y = low_chords(i)
                If SI_Units = False Then
                    pt.X *= feet_to_meter
                    pt.Y *= feet_to_meter
                End If
                listOfRegionPoints.Add(pt)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportHecRas:CreateRegionFromStationingHighLowChord", ex, "")
        End Try
        Return listOfRegionPoints
    End Function

    ''' <summary>
    ''' A class rather than a structure, so unset levees compare Is Nothing and list items can be
    ''' edited in place through a reference.
    ''' </summary>
    Private Class PointSingle
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Class

End Module
