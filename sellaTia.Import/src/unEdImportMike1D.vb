' Imports a network model of nodes, links and catchments from binary files into the feature tables
' reached through unEdService. OpenMike1DResultFile picks or produces an input file (a topology
' file or an older bin file) and passes it to ReadMike1DTopoFile or ReadPembinBinFile. Each reader
' takes record counts from the header and calls one loader per record on the same BinaryReader, so
' every loader must consume exactly its record's bytes, in file order. Loaders create features
' through GetPointFeature, GetLineFeature or GetPolygonFeature, then fill the feature's DataRow
' and its node connections.
Option Explicit On
Option Strict On


Imports sellaTia.TypeLib
Imports System.IO


''' <summary>
''' The module declares no fields; the only things shared between calls are the BinaryReader passed
''' down through the loaders and the tables reached through unEdService.
''' </summary>
Module unEdImportMike1D

#Region "Definice enumerací"


    ''' <summary>
    ''' Values match the node type byte in the topology file, which LoadNode casts straight to this
    ''' enum; an unlisted byte becomes an unnamed value that matches no branch there.
    ''' </summary>
    Private Enum enumNodeType
        nt_Unknown = 0
        nt_Res1DNode = 1          'Internal model node
        nt_Res1DManhole = 2       'Sewer manhole
        nt_Res1DBasin = 3         'Sewer node
        nt_Res1DOutlet = 4        'Internal model outlet
        nt_Res1DSewerNode = 5     'Sewer special node
        nt_Res1DSewerJunction = 6 'Sewer junction
        nt_Res1DStructureOutlet = 7        'Structure outlet node
    End Enum


    ''' <summary>
    ''' Values match the reach type byte read in LoadReach; only rt_Reach records carry extra
    ''' length, level and profile fields after that byte.
    ''' </summary>
    Private Enum enumReachType
        rt_Unknown = 0
        rt_Reach = 1      'River reach
        rt_Weir = 2       'Weir
        rt_Pump = 3       'Pump
        rt_Orifice = 4    'Orifice
    End Enum


    ''' <summary>
    ''' Values match the cross-section byte in topology reach records; LoadPipe also maps the older
    ''' format's profile codes onto this enum so that both formats share FillProfileData.
    ''' </summary>
    Private Enum enumCrossSectionType
        cst_Unknown = 0
        cst_Res1DCircularCrossSection = 1
        cst_Res1DEggshapedCrossSection = 2
        cst_Res1DRectangularCrossSection = 3
        cst_Res1DClosedPolygonCrossSection = 4
        cst_Res1DOpenCrossSection = 5
        cst_Res1DInterpolatedCrossSection = 6
    End Enum


#End Region

#Region "Implementace pro MIKE 1D - Res1D"

    ''' <summary>
    ''' Entry point of the import: it resolves which file to parse, may run a converter first, and
    ''' then reads at most one file, preferring the topology file over the bin file.
    ''' </summary>
    Friend Sub OpenMike1DResultFile(ByVal strRes1DFileName As String)

        Dim strM1DTopoFileName As String = String.Empty
        Dim strM1DBinFileName As String = String.Empty

        Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strRes1DFileName)
        ' The extension is upper-cased so the comparisons below ignore case, e.g. ".res1d" matches
        ' ".RES1D".
        Dim strExt As String = fi.Extension.ToUpper
        Dim convertPRF As Boolean = False

        ' For a result file, sibling files with the same base name are tried, e.g. "net.res1d"
        ' gives "net.M1Dtopo" and then "net.bin"; the converter is requested only when neither
        ' sibling exists.
        If strExt.Equals(".PRF") OrElse strExt.Equals(".RES1D") Then
            'mame parametr PRF/RES1D, zkusime konverzi
            strM1DTopoFileName = My.Computer.FileSystem.CombinePath(fi.DirectoryName, (fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length) & ".M1Dtopo"))
            ' When the topology sibling exists, the bin path is never built, so the topology file
            ' wins at the final check.
            If Not My.Computer.FileSystem.FileExists(strM1DTopoFileName) Then
                strM1DBinFileName = My.Computer.FileSystem.CombinePath(fi.DirectoryName, (fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length) & ".bin"))
                If Not My.Computer.FileSystem.FileExists(strM1DBinFileName) Then
                    convertPRF = True
                End If
            End If
        ElseIf strExt.Equals(".M1DTOPO") Then
            'mame parametr M1DTOPO
            strM1DTopoFileName = strRes1DFileName
        ElseIf strExt.Equals(".BIN") Then
            'mame parametr Pembin
            strM1DBinFileName = strRes1DFileName
        End If

        ' The converter is looked up in a "mike.sdk" subfolder beside the running assembly and
        ' gets the quoted result path, so paths with spaces arrive as one argument.
        If convertPRF Then
            Dim strexefn As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            fi = My.Computer.FileSystem.GetFileInfo(strexefn)
            strexefn = My.Computer.FileSystem.CombinePath(fi.DirectoryName, "mike.sdk\sellaTia.M1D.exe")
            Dim p As New Process()
            p.StartInfo.FileName = strexefn
            p.StartInfo.Arguments = """" & strRes1DFileName & """"
            fi = My.Computer.FileSystem.GetFileInfo(strRes1DFileName)
            ' The converter runs in the result file's folder, and WaitForExit blocks until it
            ' ends, so any sibling files it writes exist before the checks below.
            p.StartInfo.WorkingDirectory = fi.DirectoryName
            p.Start()
            p.WaitForExit()
        End If

        ' The sibling paths were built before the conversion, so these checks now find whatever
        ' files the converter produced under those names.
        If My.Computer.FileSystem.FileExists(strM1DTopoFileName) Then
            ReadMike1DTopoFile(strM1DTopoFileName)
        ElseIf My.Computer.FileSystem.FileExists(strM1DBinFileName) Then
            ReadPembinBinFile(strM1DBinFileName)
        End If

    End Sub


    ''' <summary>
    ''' Checks the profile table for a row whose nazev equals the cross-section ID, so a cross
    ''' section shared by several reaches is stored once.
    ''' </summary>
    Private Function ProfileAlreadyExists(ByRef sTableProfil As IFeatureTable, _
                                          ByVal CrsID As String) As Boolean
        ' Apostrophes are doubled for the DataTable.Select filter syntax, e.g. O'Neil becomes
        ' nazev='O''Neil'.
        Dim sSelect As String = String.Format("nazev='{0}'", Replace(CrsID, "'", "''"))
        Dim rows As DataRow() = sTableProfil.DataTable.Select(sSelect)
        If rows.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Adds one row to the profile table, holding the name, the enum name as description, width,
    ''' height and the outline as a WKB geometry in SHAPE.
    ''' </summary>
    Private Sub InsertNewProfile(ByRef sTableProfil As IFeatureTable, _
                                 ByVal profile_name As String, _
                                 ByVal profile_type As enumCrossSectionType, _
                                 ByVal profile_width As Single, _
                                 ByVal profile_height As Single, _
                                 ByVal x() As Double, _
                                 ByVal y() As Double)

        Dim r As DataRow = sTableProfil.DataTable.NewRow

        r("nazev") = profile_name
        r("popis") = profile_type.ToString
        r("sirka") = profile_width
        r("vyska") = profile_height

        ' Open sections become a line string (2); closed polygons and every other type fall back
        ' to a polygon (1) through the line after the branch.
        Dim GeometryType As Integer = 0
        If profile_type = enumCrossSectionType.cst_Res1DClosedPolygonCrossSection Then
            GeometryType = 1
        ElseIf profile_type = enumCrossSectionType.cst_Res1DOpenCrossSection Then
            GeometryType = 2
        End If
        If GeometryType = 0 Then GeometryType = 1

        Dim buffSHAPE() As Byte = Nothing
        Dim idx As Integer = 0
        If GeometryType = 1 Then
            ' The buffer is sized for a single-ring WKB polygon: 9 header bytes (byte order, type,
            ' ring count), 4 for the point count, 16 per X/Y pair; 10 points need 9 + 4 + 160 =
            ' 173 bytes.
            idx = 9 + (4 + (x.Length) * 16)
            ReDim buffSHAPE(idx - 1)

            idx = 0
            SetWKBPolygonToByteArray(x, y, idx, buffSHAPE)
        ElseIf GeometryType = 2 Then
            ' A WKB line string needs 9 header bytes (byte order, type, point count) plus 16 per
            ' point, e.g. 10 points give 169 bytes.
            idx = 9 + (x.Length * 16)
            ReDim buffSHAPE(idx - 1)

            ' idx is reset to the start of the buffer so the writer fills it from offset 0.
            idx = 0
            SetWKBLineStringToByteArray(x, y, idx, buffSHAPE)
        End If

        If buffSHAPE.Length > 0 Then
            r("SHAPE") = buffSHAPE
        End If

        sTableProfil.DataTable.Rows.Add(r)

    End Sub


    ''' <summary>
    ''' Creates a point feature with the given ID and adds it to the named table; if the table
    ''' already has a feature with that unedid, the new one is renamed to "&lt;ID&gt;_&lt;current
    ''' ticks&gt;" so both are kept.
    ''' </summary>
    Private Function GetPointFeature(ByVal p As unEdPoint, _
                                     ByVal table_name As String, _
                                     ByVal point_name As String) As IFeature
        Dim sTable As IFeatureTable = unEdService.Table(table_name)
        ' The feature is created under the original name first; only its sellaTiaID is replaced
        ' when a clash is found.
        Dim objPointFeature As IFeature = CreateNewPointFeature(-1, point_name, p)
        Dim f As List(Of Integer) = sTable.SelectIndexes(String.Format("unedid='{0}'", Replace(point_name, "'", "''")))
        If f IsNot Nothing AndAlso f.Count > 0 Then
            point_name = String.Format("{0}_{1}", point_name, Now.Ticks)
            objPointFeature.sellaTiaID = point_name
        End If
        sTable.FeatureAdd(objPointFeature)
        Return objPointFeature
    End Function


    ''' <summary>
    ''' Same clash-renaming pattern as GetPointFeature, for a line built from the ordered vertex
    ''' list.
    ''' </summary>
    Private Function GetLineFeature(ByVal pt_list As List(Of unEdPoint), _
                                    ByVal table_name As String, _
                                    ByVal line_name As String) As IFeature
        Dim sTable As IFeatureTable = unEdService.Table(table_name)
        Dim objLineFeature As IFeature = CreateNewEdgeFeature(-1, line_name, pt_list)
        Dim f As List(Of Integer) = sTable.SelectIndexes(String.Format("unedid='{0}'", Replace(line_name, "'", "''")))
        If f IsNot Nothing AndAlso f.Count > 0 Then
            line_name = String.Format("{0}_{1}", line_name, Now.Ticks)
            objLineFeature.sellaTiaID = line_name
        End If
        sTable.FeatureAdd(objLineFeature)
        Return objLineFeature
    End Function


    ''' <summary>
    ''' Same clash-renaming pattern as GetPointFeature, for a polygon built from the vertex list.
    ''' </summary>
    Private Function GetPolygonFeature(ByVal pt_list As List(Of unEdPoint), _
                                       ByVal table_name As String, _
                                       ByVal polygon_name As String) As IFeature
        Dim sTable As IFeatureTable = unEdService.Table(table_name)
        Dim objPolygonFeature As IFeature = CreateNewRegionFeature(-1, polygon_name, pt_list)
        Dim f As List(Of Integer) = sTable.SelectIndexes(String.Format("unedid='{0}'", Replace(polygon_name, "'", "''")))
        If f IsNot Nothing AndAlso f.Count > 0 Then
            polygon_name = String.Format("{0}_{1}", polygon_name, Now.Ticks)
            objPolygonFeature.sellaTiaID = polygon_name
        End If
        sTable.FeatureAdd(objPolygonFeature)
        Return objPolygonFeature
    End Function


    ''' <summary>
    ''' Parses the topology file in a fixed order: an Int32 that is read and skipped, three Int32
    ''' counts (nodes, reaches, catchments), then all node, reach and catchment records one after
    ''' another.
    ''' </summary>
    Private Sub ReadMike1DTopoFile(ByVal strTopoFileName As String)

        Dim brs_M1Dbin As New BinaryReader(New FileStream(strTopoFileName, FileMode.Open))
        Try
            With brs_M1Dbin

                .ReadInt32()
                Dim node_count As Integer = .ReadInt32
                Dim reach_count As Integer = .ReadInt32
                Dim catchment_count As Integer = .ReadInt32

                ' Shared by all three loops, so each phase restarts its progress from 0 once its
                ' first item differs from the last reported value.
                Dim old_proc_value As Integer = 0

                'načteme uzly
                If node_count > 0 Then
                    ' Counts become last indexes; with 5 nodes node_count is 4 and i runs 0..4,
                    ' reporting 0, 25, 50, 75 and 100 percent.
                    node_count -= 1
                    For i As Integer = 0 To node_count
                        ' The node_count > 0 guard avoids dividing by zero when there is only one
                        ' record; progress is then not reported for that phase.
                        If node_count > 0 AndAlso CInt((100 * i) / node_count) <> old_proc_value Then
                            old_proc_value = CInt((100 * i) / node_count)
                            unEdService.ProgressValue(old_proc_value)
                        End If

                        LoadNode(brs_M1Dbin)

                    Next

                    'načteme úseky
                    If reach_count > 0 Then
                        reach_count -= 1
                        ' The language mark and the profile table are fetched once and passed to
                        ' every LoadReach call rather than looked up per record.
                        Dim lang_mark As String = unEdService.GetLanguageMark
                        Dim sTableProfil As IFeatureTable = unEdService.Table("c_profil_nazev")
                        For i As Integer = 0 To reach_count
                            If reach_count > 0 AndAlso CInt((100 * i) / reach_count) <> old_proc_value Then
                                old_proc_value = CInt((100 * i) / reach_count)
                                unEdService.ProgressValue(old_proc_value)
                            End If

                            LoadReach(brs_M1Dbin, sTableProfil, lang_mark)

                        Next

                    End If

                End If

                'načteme povodí
                If catchment_count > 0 Then
                    catchment_count -= 1
                    For i As Integer = 0 To catchment_count
                        If catchment_count > 0 AndAlso CInt((100 * i) / catchment_count) <> old_proc_value Then
                            old_proc_value = CInt((100 * i) / catchment_count)
                            unEdService.ProgressValue(old_proc_value)
                        End If

                        LoadCatchment(brs_M1Dbin)

                    Next

                End If

                brs_M1Dbin.Close()

            End With
        Finally
            If brs_M1Dbin IsNot Nothing Then
                brs_M1Dbin.Dispose()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Reads one node record (string ID, X and Y as Double, bed, terrain and area as Single, type
    ''' byte) and stores it as a point feature in k_uzel.
    ''' </summary>
    Private Sub LoadNode(ByRef brs_M1Dbin As BinaryReader)

        ' BinaryReader.ReadString expects a length-prefixed string, so the ID must be written in
        ' that form by the producing file.
        Dim strNodeID As String = brs_M1Dbin.ReadString
        Dim p As unEdPoint = New unEdPoint
        With p
            .X = brs_M1Dbin.ReadDouble
            .Y = brs_M1Dbin.ReadDouble
        End With
        Dim nodebed As Single = brs_M1Dbin.ReadSingle
        Dim nodeterrain As Single = brs_M1Dbin.ReadSingle
        Dim nodearea As Single = brs_M1Dbin.ReadSingle
        ' Defaults used for types without their own branch: subtype -1, shape 1, length 1.
        Dim length As Single = 1
        Dim nodeunedtype As Integer = -1
        Dim nodeshape As Integer = 1
        Dim type As enumNodeType = CType(brs_M1Dbin.ReadByte, enumNodeType)

        If type = enumNodeType.nt_Res1DNode Then
            nodeshape = 2
        ElseIf type = enumNodeType.nt_Res1DManhole Then
            nodeunedtype = 100
            ' Only manholes copy the area value into the length column; every other type keeps
            ' length 1.
            length = nodearea
        ElseIf type = enumNodeType.nt_Res1DBasin Then
            nodeunedtype = 210
            nodeshape = 2
        ElseIf type = enumNodeType.nt_Res1DOutlet Then
            nodeunedtype = 300
        ElseIf type = enumNodeType.nt_Res1DSewerNode Then
            nodeunedtype = 210
            nodeshape = 2
        ElseIf type = enumNodeType.nt_Res1DSewerJunction Then
            nodeunedtype = 210
            nodeshape = 2
        ElseIf type = enumNodeType.nt_Res1DStructureOutlet Then
            nodeunedtype = 300
        End If

        ' Terrain level becomes the point's Z, so the geometry carries the ground level, while bed
        ' goes only into the dno column.
        p.Z = nodeterrain
        Dim objNodeFeature As IFeature = GetPointFeature(p, "k_uzel", strNodeID)

        If objNodeFeature IsNot Nothing Then
            objNodeFeature.SubType = nodeunedtype

            With objNodeFeature.DataRow
                .Item("dno") = nodebed
                .Item("teren") = nodeterrain
                .Item("c_tvar") = nodeshape
                .Item("sirka") = nodearea
                .Item("delka") = length
                .Item("c_system_odvodneni") = 3
                .Item("DATUM") = Now
                ' The enum name of the source type is kept as a note; an unlisted type byte shows
                ' as its number here.
                .Item("poznamka") = type.ToString()
            End With

        End If

    End Sub


    ''' <summary>
    ''' Reads one reach record and stores it as a line in the table chosen by its type, connected to
    ''' its start and end nodes in k_uzel.
    ''' </summary>
    Private Sub LoadReach(ByRef brs_M1Dbin As BinaryReader, _
                          ByRef sTableProfil As IFeatureTable, _
                          ByVal lm As String)

        Dim strReachID As String = brs_M1Dbin.ReadString
        ' Points are stored as X and Y Double plus Z Single, 20 bytes each.
        Dim point_count As Integer = brs_M1Dbin.ReadInt32

        If point_count > 0 Then
            point_count -= 1

            Dim pt_list As List(Of unEdPoint) = New List(Of unEdPoint)
            For j As Integer = 0 To point_count
                Dim p As unEdPoint = New unEdPoint
                p.X = brs_M1Dbin.ReadDouble
                p.Y = brs_M1Dbin.ReadDouble
                p.Z = brs_M1Dbin.ReadSingle
                pt_list.Add(p)

            Next

            Dim strStartNodeID As String = brs_M1Dbin.ReadString
            Dim strEndNodeID As String = brs_M1Dbin.ReadString
            ' The start and end node IDs and the type follow the vertex list in the stream, so
            ' they can only be read after all points.
            Dim type As enumReachType = CType(brs_M1Dbin.ReadByte, enumReachType)

            'reach properties
            Dim objReachFeature As IFeature = Nothing
            Dim f_reach_length As Single = 0
            Dim f_reach_start_wl As Single = 0
            Dim f_reach_end_wl As Single = 0
            Dim f_profile_width As Single = 0
            Dim f_profile_height As Single = 0
            Dim profile_type As enumCrossSectionType = enumCrossSectionType.cst_Unknown
            Dim strCrosssectionID As String = String.Empty

            ' Only plain reaches carry length, start and end levels and the profile block; weirs,
            ' pumps and orifices end their record at the type byte.
            If type = enumReachType.rt_Reach Then
                f_reach_length = brs_M1Dbin.ReadSingle
                f_reach_start_wl = brs_M1Dbin.ReadSingle
                f_reach_end_wl = brs_M1Dbin.ReadSingle

                profile_type = CType(brs_M1Dbin.ReadByte, enumCrossSectionType)
                f_profile_width = brs_M1Dbin.ReadSingle
                f_profile_height = brs_M1Dbin.ReadSingle

                ' Only closed-polygon and open sections have a point list in the stream; circular,
                ' egg-shaped and rectangular sections are described by width and height alone.
                If profile_type = enumCrossSectionType.cst_Res1DClosedPolygonCrossSection OrElse _
                   profile_type = enumCrossSectionType.cst_Res1DOpenCrossSection Then
                    strCrosssectionID = LoadCrossSection(brs_M1Dbin, sTableProfil, profile_type, f_profile_width, f_profile_height)
                End If

                objReachFeature = GetLineFeature(pt_list, "k_usek", strReachID)
            ElseIf type = enumReachType.rt_Weir Then
                objReachFeature = GetLineFeature(pt_list, "k_preliv", strReachID)
            ElseIf type = enumReachType.rt_Pump Then
                objReachFeature = GetLineFeature(pt_list, "k_cerpadlo", strReachID)
            ElseIf type = enumReachType.rt_Orifice Then
                objReachFeature = GetLineFeature(pt_list, "k_otvor", strReachID)
            End If

            If objReachFeature IsNot Nothing Then
                ' Subtype -1 is set for every reach type read here.
                objReachFeature.SubType = -1

                Dim new_row As DataRow = objReachFeature.DataRow
                With new_row
                    If type = enumReachType.rt_Reach Then
                        .Item("delka") = f_reach_length
                        .Item("vtok") = f_reach_start_wl
                        .Item("vytok") = f_reach_end_wl

                        ' For a reach, FillProfileData writes profile type, name, width and
                        ' height; strCrosssectionID is empty unless a point-list section was read.
                        FillProfileData(new_row, profile_type, f_profile_width, f_profile_height, strCrosssectionID, lm)
                        .Item("c_system_odvodneni") = 3
                    End If

                    ' Connections are made by node ID in k_uzel, using the IDs from the file.
                    objReachFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", strStartNodeID)
                    objReachFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", strEndNodeID)

                    .Item("DATUM") = Now
                    .Item("poznamka") = type.ToString()
                End With

            End If


        End If

    End Sub


    ''' <summary>
    ''' Reads a cross-section block (ID, Int32 point count, then per point two Singles and one
    ''' skipped byte) and returns the ID, adding a profile row only if none exists under that name.
    ''' </summary>
    Private Function LoadCrossSection(ByRef brs_M1Dbin As BinaryReader, _
                                      ByRef sTableProfil As IFeatureTable, _
                                      ByVal profile_type As enumCrossSectionType, _
                                      ByVal profile_width As Single, _
                                      ByVal profile_height As Single) As String

        Dim res As String = String.Empty

        Dim strCrosssectionID As String = brs_M1Dbin.ReadString
        Dim profile_point_count As Integer = brs_M1Dbin.ReadInt32
        ' The count becomes the upper bound of the arrays; 4 points give xc(3) and yc(3), indexes
        ' 0..3.
        profile_point_count -= 1

        Dim f As Single = CType(0, Single)
        Dim xc(profile_point_count) As Double
        Dim yc(profile_point_count) As Double

        For i As Integer = 0 To profile_point_count
            f = brs_M1Dbin.ReadSingle
            xc(i) = f
            f = brs_M1Dbin.ReadSingle
            yc(i) = f
            ' Each point has a trailing byte that is read only to keep the stream aligned with the
            ' next point.
            brs_M1Dbin.ReadByte()
        Next

        If Not ProfileAlreadyExists(sTableProfil, strCrosssectionID) Then
            InsertNewProfile(sTableProfil, strCrosssectionID, profile_type, profile_width, profile_height, xc, yc)
        End If

        ' The ID is returned whether the row was added now or earlier, so every reach using that
        ' section points to the same profile name.
        res = strCrosssectionID

        Return res

    End Function


    ''' <summary>
    ''' Sets the profile type code and a display name on the reach row from the section type, with
    ''' sizes turned from metres into whole millimetres.
    ''' </summary>
    Private Sub FillProfileData(ByRef new_row As DataRow, _
                                ByVal profile_type As enumCrossSectionType, _
                                ByVal profile_width As Single, _
                                ByVal profile_height As Single, _
                                ByVal pName As String, _
                                ByVal lm As String)

        If profile_type = enumCrossSectionType.cst_Res1DCircularCrossSection Then
            new_row("c_profil_typ") = 1 'EnumProfileType.pft_Circle
            ' Example: width 0.6 gives "DN600"; CInt rounds the scaled Single to the nearest
            ' integer.
            new_row("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * profile_width))
        ElseIf profile_type = enumCrossSectionType.cst_Res1DEggshapedCrossSection Then
            new_row("c_profil_typ") = 2 'EnumProfileType.pft_Egg
            ' Example: width 0.6 and height 0.9 give "600/900".
            new_row("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * profile_width), CInt(1000 * profile_height))
        ElseIf profile_type = enumCrossSectionType.cst_Res1DRectangularCrossSection Then
            new_row("c_profil_typ") = 4 'EnumProfileType.pft_Rectangle
            ' The rectangle prefix depends on the language mark: "CS" gives e.g. "OBD1000/500",
            ' any other mark gives "RECT1000/500".
            If lm.Equals("CS") Then
                new_row("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * profile_width), CInt(1000 * profile_height))
            Else
                new_row("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(1000 * profile_width), CInt(1000 * profile_height))
            End If
        ElseIf profile_type = enumCrossSectionType.cst_Res1DClosedPolygonCrossSection Then
            ' Point-list sections get type code 0 and take the cross-section ID as name, which
            ' links the reach to the row added by InsertNewProfile.
            new_row("c_profil_typ") = 0 'EnumProfileType.pft_Unknown
            new_row("c_profil_nazev") = pName
        ElseIf profile_type = enumCrossSectionType.cst_Res1DOpenCrossSection Then
            new_row("c_profil_typ") = 0 'EnumProfileType.pft_Unknown
            new_row("c_profil_nazev") = pName
        Else
        End If

        ' Width and height are written for every type, including unknown ones that received no
        ' type code or name above.
        new_row("sirka") = profile_width
        new_row("vyska") = profile_height
    End Sub


    ''' <summary>
    ''' Reads one catchment record (string ID, Double area, Int32 point count, points of X/Y Double
    ''' and Z Single) and stores it as a polygon in povodi.
    ''' </summary>
    Private Sub LoadCatchment(ByVal brs_M1Dbin As BinaryReader)

        Dim strCatchmentID As String = brs_M1Dbin.ReadString
        Dim f_area As Double = brs_M1Dbin.ReadDouble
        Dim point_count As Integer = brs_M1Dbin.ReadInt32

        If point_count > 0 Then
            point_count -= 1
            Dim pt_list As List(Of unEdPoint) = New List(Of unEdPoint)

            For i As Integer = 0 To point_count
                Dim p As unEdPoint = New unEdPoint
                p.X = brs_M1Dbin.ReadDouble
                p.Y = brs_M1Dbin.ReadDouble
                p.Z = brs_M1Dbin.ReadSingle
                pt_list.Add(p)

            Next

            Dim objCatchmentFeature As IFeature = GetPolygonFeature(pt_list, "povodi", strCatchmentID)

            If objCatchmentFeature IsNot Nothing Then
                objCatchmentFeature.SubType = -1

                With objCatchmentFeature.DataRow
                    ' The area comes from the file; it is not computed from the polygon.
                    .Item("plocha") = f_area
                    .Item("c_system_odvodneni") = 3
                    .Item("DATUM") = Now
                End With

            End If

        End If

    End Sub

#End Region

#Region "Implementace pro zastaralou verzi MIKE 1D - Pembin"

    ''' <summary>
    ''' Parses the older bin format: three Int32 counts (manholes, structures, pipes), then the
    ''' records of each group in that order.
    ''' </summary>
    Private Sub ReadPembinBinFile(ByVal strBinFileName As String)

        Dim pembin_version As Byte = 0
        ' The format version is taken from the file's last-write time: files changed after a fixed
        ' cutoff date count as version 1, whose structure and pipe records start with an extra
        ' name field.
        If (FileDateTime(strBinFileName) > New Date(2002, 3, 25)) Then
            pembin_version = 1
        End If
        Dim brs_Pembin As BinaryReader = New BinaryReader(New FileStream(strBinFileName, FileMode.Open))
        Try

            With brs_Pembin

                Dim manhole_count As Integer = .ReadInt32
                Dim structure_count As Integer = .ReadInt32
                Dim pipe_count As Integer = .ReadInt32

                Dim old_proc_value As Integer = 0

                'načteme šachty
                If manhole_count > 0 Then
                    ' Same progress scheme as ReadMike1DTopoFile: counts become last indexes and
                    ' percentages run from 0 to 100 per group.
                    manhole_count -= 1
                    For i As Integer = 0 To manhole_count
                        If manhole_count > 0 AndAlso CInt((100 * i) / manhole_count) <> old_proc_value Then
                            old_proc_value = CInt((100 * i) / manhole_count)
                            unEdService.ProgressValue(old_proc_value)
                        End If

                        LoadManhole(brs_Pembin)

                    Next

                    'načteme objekty
                    If structure_count > 0 Then
                        structure_count -= 1
                        For i As Integer = 0 To structure_count
                            If structure_count > 0 AndAlso CInt((100 * i) / structure_count) <> old_proc_value Then
                                old_proc_value = CInt((100 * i) / structure_count)
                                unEdService.ProgressValue(old_proc_value)
                            End If

                            LoadStructure(brs_Pembin, pembin_version)

                        Next

                    End If

                    'načteme potrubí
                    If pipe_count > 0 Then
                        Dim lang_mark As String = unEdService.GetLanguageMark
                        pipe_count -= 1
                        For i As Integer = 0 To pipe_count
                            If pipe_count > 0 AndAlso CInt((100 * i) / pipe_count) <> old_proc_value Then
                                old_proc_value = CInt((100 * i) / pipe_count)
                                unEdService.ProgressValue(old_proc_value)
                            End If

                            LoadPipe(brs_Pembin, pembin_version, lang_mark)

                        Next

                    End If

                End If

                brs_Pembin.Close()

            End With
        Finally
            If brs_Pembin IsNot Nothing Then
                brs_Pembin.Dispose()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Reads one manhole record: type byte, name with a one-byte length, then X, Y, bed and terrain
    ''' as Int32 values in hundredths.
    ''' </summary>
    Private Sub LoadManhole(ByRef brs_Pembin As BinaryReader)

        Dim SubType As Integer = 0

        Dim type As Byte = brs_Pembin.ReadByte
        Dim shape As Integer = 1
        ' Type codes 1 to 5 map to subtypes 100, 210, 230, 240 and 300; any other code keeps
        ' subtype 0 and shape 1.
        If type = 1 Then
            SubType = 100
        ElseIf type = 2 Then
            SubType = 210
            shape = 2
        ElseIf type = 3 Then
            SubType = 230
            shape = 2
        ElseIf type = 4 Then
            SubType = 240
            shape = 2
        ElseIf type = 5 Then
            SubType = 300
        End If

        Dim name As String = String.Empty
        ' The type variable is reused for the name length, so names hold at most 255 bytes,
        ' decoded with Encoding.Default.
        type = brs_Pembin.ReadByte
        If type > 0 Then
            Dim name_bytes() As Byte = brs_Pembin.ReadBytes(type)
            name = System.Text.Encoding.Default.GetString(name_bytes)
        End If

        Dim p As unEdPoint = New unEdPoint
        Dim i As Integer = brs_Pembin.ReadInt32
        ' Coordinates are stored in hundredths, e.g. 123456 becomes 1234.56.
        p.X = 1.0R * i / 100
        i = brs_Pembin.ReadInt32
        p.Y = 1.0R * i / 100
        i = brs_Pembin.ReadInt32
        Dim bed As Single = System.Convert.ToSingle(1.0R * i / 100)
        i = brs_Pembin.ReadInt32
        Dim terrain As Single = System.Convert.ToSingle(1.0R * i / 100)
        p.Z = terrain

        ' Width and length are fixed at 1 because this record carries no size for the node.
        Dim objNodeFeature As IFeature = GetPointFeature(p, "k_uzel", name)
        If objNodeFeature IsNot Nothing Then
            objNodeFeature.SubType = SubType

            With objNodeFeature.DataRow
                .Item("dno") = bed
                .Item("teren") = terrain
                .Item("c_tvar") = shape
                .Item("sirka") = 1
                .Item("delka") = 1
                .Item("c_system_odvodneni") = 3
                .Item("DATUM") = Now
            End With

        End If

    End Sub


    ''' <summary>
    ''' Reads one structure record and, for weirs (3) and pumps (4), adds a two-point line between
    ''' its two nodes; any other type is read to keep the stream in step but adds nothing.
    ''' </summary>
    Private Sub LoadStructure(ByRef brs_Pembin As BinaryReader, _
                              ByVal pembin_version As Byte)

        Dim SubType As Integer = -1
        Dim str As String = String.Empty

        Dim type As Byte = brs_Pembin.ReadByte
        Dim label As String = String.Empty
        If type = 3 Then
            label = "k_preliv"
        ElseIf type = 4 Then
            label = "k_cerpadlo"
        End If

        Dim name As String = String.Empty
        Dim name_bytes() As Byte
        ' Version 1 files carry the structure's own name first; older files have only the two node
        ' names.
        If pembin_version = 1 Then
            type = brs_Pembin.ReadByte
            If type > 0 Then
                name_bytes = brs_Pembin.ReadBytes(type)
                name = System.Text.Encoding.Default.GetString(name_bytes)
            End If
        End If

        str = String.Empty
        type = brs_Pembin.ReadByte
        If type > 0 Then
            name_bytes = brs_Pembin.ReadBytes(type)
            str = System.Text.Encoding.Default.GetString(name_bytes)
            ' Without its own name, the structure is named after its first node.
            If name.Length < 1 Then
                name = str
            End If
        End If

        Dim upname As String = String.Empty
        type = brs_Pembin.ReadByte
        If type > 0 Then
            name_bytes = brs_Pembin.ReadBytes(type)
            upname = System.Text.Encoding.Default.GetString(name_bytes)
        End If

        ' The line is built only when both nodes are already in k_uzel; its vertices are the first
        ' vertex of each node's geometry, so a missing node drops the structure.
        If label.Length > 0 Then
            Dim UpNode As IFeature = unEdService.Table("k_uzel").Feature(str)
            If UpNode IsNot Nothing Then
                Dim a_verts As List(Of unEdPoint) = New List(Of unEdPoint)
                a_verts.Add(New unEdPoint(UpNode.GraphicObject.Vertex(0)))
                UpNode = unEdService.Table("k_uzel").Feature(upname)
                If UpNode IsNot Nothing Then
                    a_verts.Add(New unEdPoint(UpNode.GraphicObject.Vertex(0)))

                    Dim objObjectFeature As IFeature = GetLineFeature(a_verts, label, name)
                    If objObjectFeature IsNot Nothing Then
                        objObjectFeature.SubType = SubType

                        With objObjectFeature.DataRow
                            .Item("c_system_odvodneni") = 3
                        End With

                        ' The first node name read is the From connection and the second the To
                        ' connection.
                        objObjectFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", str)
                        objObjectFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", upname)

                        With objObjectFeature.DataRow
                            .Item("DATUM") = Now
                        End With

                    End If

                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Reads one pipe record and adds a reach between its two nodes in k_usek, with levels and
    ''' profile taken from the record.
    ''' </summary>
    Private Sub LoadPipe(ByRef brs_Pembin As BinaryReader, _
                         ByVal pembin_version As Byte, _
                         ByVal lm As String)

        Dim name As String = String.Empty
        Dim name_bytes() As Byte

        Dim type As Byte = 0
        ' As in LoadStructure, version 1 records start with the pipe's own name, and the first
        ' node name stands in for it when that name is empty.
        If pembin_version = 1 Then
            type = brs_Pembin.ReadByte
            If type > 0 Then
                name_bytes = brs_Pembin.ReadBytes(type)
                name = System.Text.Encoding.Default.GetString(name_bytes)
            End If
        End If

        Dim str As String = String.Empty
        type = brs_Pembin.ReadByte
        If type > 0 Then
            name_bytes = brs_Pembin.ReadBytes(type)
            str = System.Text.Encoding.Default.GetString(name_bytes)
            If name.Length < 1 Then
                name = str
            End If
        End If

        Dim upname As String = String.Empty
        type = brs_Pembin.ReadByte
        If type > 0 Then
            name_bytes = brs_Pembin.ReadBytes(type)
            upname = System.Text.Encoding.Default.GetString(name_bytes)
        End If

        ' Inflow and outflow levels are stored in hundredths, e.g. 25050 becomes 250.5.
        Dim inflow As Single = System.Convert.ToSingle(1.0R * brs_Pembin.ReadInt32 / 100)
        Dim outflow As Single = System.Convert.ToSingle(1.0R * brs_Pembin.ReadInt32 / 100)

        Dim profile_type As enumCrossSectionType = enumCrossSectionType.cst_Unknown
        type = brs_Pembin.ReadByte
        ' Profile codes 1, 2 and 3 map to circular, egg-shaped and rectangular; every other code
        ' is treated as a closed polygon.
        If type = 1 Then
            profile_type = enumCrossSectionType.cst_Res1DCircularCrossSection
        ElseIf type = 2 Then
            profile_type = enumCrossSectionType.cst_Res1DEggshapedCrossSection
        ElseIf type = 3 Then
            profile_type = enumCrossSectionType.cst_Res1DRectangularCrossSection
        Else
            profile_type = enumCrossSectionType.cst_Res1DClosedPolygonCrossSection
        End If

        Dim f_profile_width As Single = System.Convert.ToSingle(1.0R * brs_Pembin.ReadInt32 / 100)
        ' Height starts equal to the width and is replaced below for every non-circular type.
        Dim f_profile_height As Single = f_profile_width

        Dim s As String = String.Empty
        type = brs_Pembin.ReadByte
        If type > 0 Then
            name_bytes = brs_Pembin.ReadBytes(type)
            s = System.Text.Encoding.Default.GetString(name_bytes)
            ' Commas, double quotes and apostrophes are removed from the profile name, e.g.
            ' "A'1,2" becomes "A12".
            If s.Contains(",") Then
                s = s.Replace(",", "")
            End If
            If s.Contains("""") Then
                s = s.Replace("""", "")
            End If
            If s.Contains("'") Then
                s = s.Replace("'", "")
            End If
        End If

        ' Area is stored in ten-thousandths, e.g. 9600 becomes 0.96.
        Dim area As Double = 1.0R * brs_Pembin.ReadInt32 / 10000

        If profile_type = enumCrossSectionType.cst_Res1DEggshapedCrossSection Then
            ' Egg-shaped height is two thirds of the stored width, e.g. 1.2 gives 0.8.
            f_profile_height = System.Convert.ToSingle(f_profile_width * (2 / 3))
        ElseIf profile_type = enumCrossSectionType.cst_Res1DRectangularCrossSection Then
            ' Rectangle and polygon heights are area divided by width, e.g. area 0.96 and width
            ' 1.2 give 0.8.
            f_profile_height = System.Convert.ToSingle(area / f_profile_width)
        ElseIf profile_type = enumCrossSectionType.cst_Res1DClosedPolygonCrossSection Then
            f_profile_height = System.Convert.ToSingle(area / f_profile_width)
        End If

        Dim section_shape As Integer = brs_Pembin.ReadInt32

        ' As for structures, the pipe is created only when both named nodes already exist in
        ' k_uzel, taking each node's first vertex as an end point.
        Dim UpNode As IFeature = unEdService.Table("k_uzel").Feature(str)
        If UpNode IsNot Nothing Then
            Dim a_verts As List(Of unEdPoint) = New List(Of unEdPoint)
            a_verts.Add(New unEdPoint(UpNode.GraphicObject.Vertex(0)))
            UpNode = unEdService.Table("k_uzel").Feature(upname)
            If UpNode IsNot Nothing Then

                a_verts.Add(New unEdPoint(UpNode.GraphicObject.Vertex(0)))

                Dim objReachFeature As IFeature = GetLineFeature(a_verts, "k_usek", name)
                If objReachFeature IsNot Nothing Then
                    objReachFeature.SubType = -1

                    Dim new_row As DataRow = objReachFeature.DataRow
                    With new_row
                        ' Length is computed from the two end vertices by PointToPointDistance,
                        ' because this record carries no length field.
                        .Item("delka") = unEdImportMath.PointToPointDistance(a_verts(0), a_verts(1))
                        .Item("vtok") = inflow
                        .Item("vytok") = outflow

                        FillProfileData(new_row, profile_type, f_profile_height, f_profile_width, s, lm)
                        .Item("c_system_odvodneni") = 3
                    End With

                    objReachFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", str)
                    objReachFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", upname)

                    With new_row
                        .Item("DATUM") = Now
                    End With

                End If

            End If

        End If

    End Sub
#End Region

End Module
