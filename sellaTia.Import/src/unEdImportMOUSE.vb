''' <summary>
''' Imports a MOUSE network from text files into the editor's feature tables by scanning the lines
''' for bracketed section markers and handing each section to a reader. Each reader returns the
''' index of the EndSect line that closes its section, and the caller's loop continues after that
''' line. Node, link, pump, weir and orifice readers pair a header row of column names with
''' comma-separated data rows by position, create a feature with geometry in k_uzel, k_usek,
''' k_cerpadlo, k_preliv or k_otvor, and fill its DataRow. Links, pumps, weirs and orifices find
''' their end points by looking up node IDs in k_uzel, so the node section must come earlier in the
''' file. Cross sections go to c_profil_nazev and data sets to c_data through nested single-record
''' readers that skip IDs already stored, while OpenHGFFile turns the catchment section into square
''' polygons in povodi. Every method catches and logs its own exceptions, so a failure stops only
''' the method it happens in.
''' </summary>
Friend Module unEdImportMOUSE

    'v této sekci je implementován import souboru formatu MOUSE

    '#####################################################################################################################
    'SEKCE PRO UND SOUBORY

    Friend Sub OpenUNDFile(strFile As String)

        Try
            ' Every section reader receives this same array and walks it by index, so all readers
            ' work in one shared line numbering.
            Dim arrFileLines() As String = GetTextFileContentAsStringArray(strFile)
            ' A null array or one with a single line produces no import and no message.
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                Dim i As Integer
                ' The loop variable is replaced by each reader's return value, which is the index
                ' of that section's EndSect line. The Next step then moves past it, so the
                ' section's content is not scanned again for markers. If a reader finds no
                ' EndSect, it returns the line after the marker and scanning resumes from there.
                For i = 0 To arrFileLines.Length - 1
                    If arrFileLines(i).Contains("[MOUSE_NODES]") = True Then
                        ' Nodes are read into k_uzel here. The link, pump, weir, orifice and
                        ' catchment readers look nodes up by ID and silently skip a record whose
                        ' node has not been imported yet.
                        i = ReadSection_NODES(arrFileLines, i)
                    Else
                        If arrFileLines(i).Contains("[MOUSE_LINKS]") = True Then
                            i = ReadSection_LINKS(arrFileLines, i)
                        Else
                            If arrFileLines(i).Contains("[MOUSE_PUMPS]") = True Then
                                i = ReadSection_PUMPS(arrFileLines, i)
                            Else
                                If arrFileLines(i).Contains("[MOUSE_WEIRS]") = True Then
                                    i = ReadSection_WEIRS(arrFileLines, i)
                                Else
                                    If arrFileLines(i).Contains("[MOUSE_ORIFICES]") = True Then
                                        i = ReadSection_ORIFICES(arrFileLines, i)
                                    Else
                                        If arrFileLines(i).Contains("[MOUSE_CROSS_SECTIONS]") = True Then
                                            i = ReadSection_CROSS_SECTIONS(arrFileLines, i)
                                        Else
                                            ' This section is not read. Its lines are then tested
                                            ' one by one against the same marker checks as any
                                            ' other line.
                                            If arrFileLines(i).Contains("[MOUSE_PASSIVE_CONTROL]") = True Then
                                                '---pasivni kontrolu ignorujeme
                                            Else
                                                If arrFileLines(i).Contains("[MOUSE_TABULAR_DATA]") = True Then
                                                    i = ReadSection_TABULAR_DATA(arrFileLines, i)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' The section readers catch their own exceptions, so this mainly covers reading the
            ' file and the marker scan itself. An exception here ends the rest of the scan.
            GlobalWriteError("unEdImportMOUSE:OpenUNDFile", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Reads NODE rows up to the next EndSect and creates one single-vertex point feature per row
    ''' in k_uzel. The return value is the index of that EndSect.
    ''' </summary>
    Private Function ReadSection_NODES(arrFileLines() As String, position As Integer) As Integer

        Try

            ' The status text is looked up by a language key, so the message follows the user's
            ' language.
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))

            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            ' Skips the marker line. From here on, position is both the default return value and
            ' the base that the row offsets are counted from.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' The header row fixes the column order for every NODE row after it, so the header
                ' must come before the data. Quotes are removed and the text after the first '='
                ' is split on commas, so a value that itself contains a comma would shift all
                ' later columns.
                If arrFileLines(i).Contains("NODEHeader =") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    ' HeaderLenght is the last column index, and data rows are read only up to it.
                    ' Extra data fields are ignored. A row with fewer fields than the header makes
                    ' arrData(k) raise, and the Catch then ends this reader.
                    HeaderLenght = arrHeader.Length - 1

                Else

                    ' "NODE =" does not occur inside "NODEHeader =", so header lines never reach
                    ' this branch.
                    If arrFileLines(i).Contains("NODE =") = True Then

                        '---DAT radek rozsekat do pole Data
                        StartPosition = arrFileLines(i).IndexOf("=")
                        arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                        '---naplnim vyslednou tabulku
                        'k_uzel
                        Dim FeatureNumber As Integer = i - position
                        key = FeatureNumber.ToString

                        Dim nodeID As String = key
                        Dim ptList As New List(Of TypeLib.unEdPoint)
                        Dim pt As New TypeLib.unEdPoint
                        Dim k As Integer
                        ' The first pass trims header and data in place and picks out only the ID
                        ' and the coordinates. The second pass below reuses the trimmed arrays
                        ' without trimming again.
                        For k = 0 To HeaderLenght
                            arrHeader(k) = arrHeader(k).Trim
                            arrData(k) = arrData(k).Trim
                            Select Case arrHeader(k).ToUpper
                                Case "NODEID"
                                    nodeID = arrData(k)
                                Case "X"
                                    ' An empty X or Y leaves that coordinate at whatever the new
                                    ' unEdPoint was created with.
                                    If arrData(k).Trim.Length > 0 Then
                                        pt.X = StringToNumber(arrData(k))
                                    End If
                                Case "Y"
                                    If arrData(k).Trim.Length > 0 Then
                                        pt.Y = StringToNumber(arrData(k))
                                    End If
                            End Select
                        Next
                        ' Each node has exactly one vertex. The link, pump, weir, orifice and
                        ' catchment readers take Vertexes(0) of this geometry as their anchor
                        ' coordinate.
                        ptList.Add(pt)

                        Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.POINT, ptList)
                        Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.POINT)

                        ' The feature is created under nodeID, the same text that the later
                        ' readers pass to kUzel.Feature when they resolve FROMNODE, TONODE,
                        ' LOCATION or FLOWTO. The row offset is passed as the feature number.
                        Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, nodeID)
                        feature.Style = Style
                        kUzel.FeatureAdd(feature)
                        If feature IsNot Nothing Then
                            ' The attribute pass writes into the feature's DataRow in header
                            ' order, so a column later in the header overrides a value that an
                            ' earlier column set.
                            Dim rowUzel As System.Data.DataRow = feature.DataRow
                            Dim NodeTypeNo As Integer = 0
                            For k = 0 To HeaderLenght
                                Select Case arrHeader(k).ToUpper
                                    Case "TYPENO"
                                        ' The field is converted to Integer implicitly, so an
                                        ' empty or non-numeric TYPENO raises and ends this reader
                                        ' through the Catch.
                                        NodeTypeNo = arrData(k)
                                        ' TypeNo 2 and 4 both give SubType 210 and c_tvar 2. Other
                                        ' values are multiplied by 100: for example, 3 gives
                                        ' SubType 300 and c_tvar 2. Only TypeNo 1 gives c_tvar 1.
                                        If NodeTypeNo = 2 OrElse NodeTypeNo = 4 Then
                                            '---konec vetve "1"
                                            feature.SubType = 210
                                            rowUzel("c_tvar") = 2
                                        Else
                                            feature.SubType = 100 * NodeTypeNo
                                            If NodeTypeNo = 1 Then
                                                rowUzel("c_tvar") = 1
                                            Else
                                                rowUzel("c_tvar") = 2
                                            End If
                                        End If
                                    Case "DIAMETER"
                                        '---prumer "1"=sirka a delka
                                        If arrData(k).Trim.Length > 0 Then
                                            ' The one diameter value is written to both sirka and
                                            ' delka. An empty field falls back to 1 for both.
                                            rowUzel("sirka") = StringToNumber(arrData(k))
                                            rowUzel("delka") = StringToNumber(arrData(k))
                                        Else
                                            rowUzel("sirka") = 1
                                            rowUzel("delka") = 1
                                        End If
                                    Case "INVERTLEVEL"
                                        '---vpusti "1"=dno
                                        If arrData(k).Trim.Length > 0 Then
                                            ' An empty level leaves dno as it was on the new row.
                                            rowUzel("dno") = StringToNumber(arrData(k))
                                        End If
                                    Case "GROUNDLEVEL"
                                        '---kota terenu "1"
                                        If arrData(k).Trim.Length > 0 Then
                                            rowUzel("teren") = StringToNumber(arrData(k))
                                        End If
                                    Case "WATERLEVEL"
                                        ' The water level fills teren only for SubType 300 nodes
                                        ' whose teren is still DBNull. SubType is set by the
                                        ' TYPENO case in this same loop, so TYPENO must come
                                        ' before WATERLEVEL in the header. A non-empty GROUNDLEVEL
                                        ' earlier in the header takes precedence. Example: TypeNo
                                        ' 3, empty GroundLevel and WaterLevel 245.2 give teren
                                        ' 245.2.
                                        If arrData(k).Trim.Length > 0 Then
                                            If feature.SubType = 300 Then
                                                If IsDBNull(rowUzel("teren")) Then
                                                    '--vyuziji info o kote zaplaveni pri vypar.
                                                    rowUzel("teren") = StringToNumber(arrData(k))
                                                End If
                                            End If
                                        End If
                                End Select
                            Next
                            ' Stamps every imported node with the import time.
                            rowUzel("DATUM") = Date.Now
                        End If
                    Else
                        ' Lines that are neither header, data nor EndSect are passed over. At
                        ' EndSect the index is kept so the caller resumes after it.
                        If arrFileLines(i).Contains("EndSect") = True Then
                            position = i
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_NODES", ex, "")
        End Try

        ' Returned on every path. After an exception it still holds the marker index plus one,
        ' unless EndSect had already been reached.
        Return position

    End Function

    ''' <summary>
    ''' Reads LINK rows into k_usek as two-vertex segments between nodes that already exist, then
    ''' derives profile size and name for each row. The return value is the index of the closing
    ''' EndSect.
    ''' </summary>
    Private Function ReadSection_LINKS(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))

            Dim kUsek As TypeLib.IFeatureTable = unEdService.Table("k_usek")
            ' k_uzel is only read here, to turn FROMNODE and TONODE into coordinates.
            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing
            Dim profileDim As Double = 0
            Dim profileWidth As Double = 0

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' The same header handling as for nodes applies: the header fixes column
                ' positions, and it must come before the LINK rows.
                If arrFileLines(i).Contains("LINKHeader =") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    HeaderLenght = arrHeader.Length - 1

                Else

                    ' "LINK =" does not occur inside "LINKHeader =", so the two branches cannot
                    ' both match.
                    If arrFileLines(i).Contains("LINK =") = True Then

                        '---DAT radek rozsekat do pole Data
                        StartPosition = arrFileLines(i).IndexOf("=")
                        arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                        '---naplnim vyslednou tabulku
                        'k_usek
                        Dim FeatureNumber As Integer = i - position
                        ' The row offset from the line after the marker is the fallback ID when
                        ' there is no LINKID column.
                        key = FeatureNumber.ToString

                        Dim linkID As String = key
                        Dim nodeID01 As String = String.Empty
                        Dim nodeID02 As String = String.Empty
                        Dim ptList As New List(Of TypeLib.unEdPoint)
                        Dim k As Integer
                        ' The first pass collects only the link ID and the two end node IDs. Both
                        ' node IDs start empty, so a header without FROMNODE or TONODE leaves them
                        ' empty.
                        For k = 0 To HeaderLenght
                            arrHeader(k) = arrHeader(k).Trim
                            arrData(k) = arrData(k).Trim
                            Select Case arrHeader(k).ToUpper
                                Case "LINKID"
                                    linkID = arrData(k)
                                Case "FROMNODE"
                                    nodeID01 = arrData(k)
                                Case "TONODE"
                                    nodeID02 = arrData(k)
                            End Select
                        Next

                        ' Both end nodes must already be in k_uzel. Otherwise the row creates no
                        ' feature and no message is written.
                        If kUzel.Feature(nodeID01) IsNot Nothing Then

                            '---pokud tento první uzel existuje
                            ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)))

                            If kUzel.Feature(nodeID02) IsNot Nothing Then

                                '---pokud existuje i druhý uzel
                                ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID02).GraphicObject.Vertexes(0)))
                                ' The segment runs from the from-node's vertex to the to-node's
                                ' vertex, so the link follows the node positions imported earlier.
                                Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt, ptList)
                                Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)

                                Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, linkID)
                                feature.Style = Style
                                kUsek.FeatureAdd(feature)
                                If feature IsNot Nothing Then
                                    Dim rowUsek As System.Data.DataRow = feature.DataRow
                                    Dim LinkTypeNo As Integer = 0
                                    ' The second pass fills the row. c_profil_typ, set from
                                    ' TYPENO, decides how AdjustDataOfProfileType at the end
                                    ' derives sirka and the profile name.
                                    For k = 0 To HeaderLenght
                                        Select Case arrHeader(k).ToUpper
                                            Case "TYPENO"
                                                ' The field is converted to Integer implicitly, so
                                                ' an empty or non-numeric TYPENO raises and ends
                                                ' this reader.
                                                LinkTypeNo = arrData(k)
                                                '---1=pipe,2=channel,3=pump,4=orifice,5=deflector/weir
                                                Select Case LinkTypeNo
                                                    Case 1
                                                        'Pipe -> kruhový profil
                                                        rowUsek("c_profil_typ") = 1
                                                    Case 2
                                                        'Channel -> nepravidelny profil
                                                        rowUsek("c_profil_typ") = 0
                                                    Case 3
                                                        'Pump -> pokažde je to sracka
                                                        rowUsek("c_profil_typ") = 4
                                                    Case 4
                                                        'Orifice -> trouba
                                                        rowUsek("c_profil_typ") = 3
                                                    Case 5
                                                        'Weir -> obdelny profil
                                                        rowUsek("c_profil_typ") = 2
                                                    ' Type 6 sets both profile type 0 and a fixed
                                                    ' profile name. A non-empty CRSID later in the
                                                    ' header replaces that name.
                                                    Case 6
                                                        ' ProfileType is unknown by MOUSE export
                                                        rowUsek("c_profil_typ") = 0
                                                        rowUsek("c_profil_nazev") = "CRS Irregular"
                                                    Case Else
                                                        ' Unlisted type numbers get -1, which
                                                        ' AdjustDataOfProfileType leaves unchanged.
                                                        rowUsek("c_profil_typ") = -1
                                                End Select

                                            Case "CRSID"
                                                '---profil.nazev
                                                If arrData(k).Trim.Length > 0 Then
                                                    ' For profile types 1 to 4, this name is overwritten
                                                    ' later by AdjustDataOfProfileType.
                                                    rowUsek("c_profil_nazev") = arrData(k)
                                                End If

                                            Case "DIAMETER"
                                                'prumer ("1") a vyska (ostatni). pokud odmocnina, je to prumer, jinak vyska
                                                If arrData(k).Trim.Length > 0 Then
                                                    ' DIAMETER and HEIGHT both write vyska, so whichever
                                                    ' column comes later in the header wins.
                                                    profileDim = StringToNumber(arrData(k))
                                                    rowUsek("vyska") = profileDim
                                                End If
                                            Case "SCALEORWIDTH"
                                                '---sirka ("5")
                                                If arrData(k).Trim.Length > 0 Then
                                                    ' This width is kept for profile type 4 and for
                                                    ' types 0 and -1. For types 1, 2 and 3,
                                                    ' AdjustDataOfProfileType recomputes sirka from
                                                    ' vyska.
                                                    profileWidth = CDbl(StringToNumber(arrData(k)))
                                                    rowUsek("sirka") = profileWidth
                                                End If

                                            Case "HEIGHT"
                                                '---vyska ("1","2", na ostatni neni, asi nepravidelne)
                                                If arrData(k).Trim.Length > 0 Then
                                                    profileDim = StringToNumber(arrData(k))
                                                    rowUsek("vyska") = profileDim
                                                End If

                                            Case "MATERIALNO"
                                                '---material
                                                If arrData(k).Trim.Length > 0 Then
                                                    ' Codes 1 to 3 share one material value. Codes
                                                    ' outside 1 to 8 leave c_material unset, and a
                                                    ' non-numeric field makes CInt raise.
                                                    Select Case CInt(arrData(k))
                                                        Case 1 To 3
                                                            rowUsek("c_material") = "beton"
                                                        Case 4
                                                            rowUsek("c_material") = "plast"
                                                        Case 5
                                                            rowUsek("c_material") = "ocel"
                                                        Case 6
                                                            rowUsek("c_material") = "kamenina"
                                                        Case 7
                                                            rowUsek("c_material") = "zdivo"
                                                        Case 8
                                                            rowUsek("c_material") = "nedefinováno"
                                                    End Select
                                                End If

                                            Case "UPLEVEL"
                                                'vtok
                                                If arrData(k).Trim.Length > 0 Then
                                                    profileDim = StringToNumber(arrData(k))
                                                    ' UPLEVEL and DWLEVEL are copied as numbers into
                                                    ' vtok and vytok.
                                                    rowUsek("vtok") = profileDim
                                                End If

                                            Case "DWLEVEL"
                                                'vytok
                                                If arrData(k).Trim.Length > 0 Then
                                                    profileDim = StringToNumber(arrData(k))
                                                    rowUsek("vytok") = profileDim
                                                End If


                                        End Select
                                    Next

                                    ' Both connections point into k_uzel by the IDs that were just
                                    ' resolved, so each end is known to exist at this point.
                                    feature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID01)
                                    feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID02)

                                    rowUsek("DATUM") = Date.Now

                                    ' Runs after every column has been written, so it sees the
                                    ' final c_profil_typ, vyska and sirka. Example: TypeNo 1 with
                                    ' Diameter 0.3 ends with vyska 0.3, sirka 0.3 and name DN300.
                                    AdjustDataOfProfileType(rowUsek)

                                End If

                            End If

                        End If

                    Else
                        ' Reaching EndSect records its index for the caller. Other lines in the
                        ' section are passed over.
                        If arrFileLines(i).Contains("EndSect") = True Then
                            position = i
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_LINKS", ex, "")
        End Try

        ' After an exception this is the marker index plus one, unless EndSect was already
        ' reached.
        Return position

    End Function

    ''' <summary>
    ''' Reads PUMP rows into k_cerpadlo as segments starting at their LOCATION node. The return
    ''' value is the index of the closing EndSect.
    ''' </summary>
    Private Function ReadSection_PUMPS(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pumps_table"))

            Dim kCerpadlo As TypeLib.IFeatureTable = unEdService.Table("k_cerpadlo")
            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' The header fixes the column positions for all PUMP rows after it.
                If arrFileLines(i).Contains("PUMPHeader =") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    HeaderLenght = arrHeader.Length - 1

                Else

                    If arrFileLines(i).Contains("PUMP =") = True Then

                        '---DAT radek rozsekat do pole Data
                        StartPosition = arrFileLines(i).IndexOf("=")
                        ' Quotes are stripped before splitting, so fields are plain
                        ' comma-separated text.
                        arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                        '---naplnim vyslednou tabulku
                        'k_cerpadlo
                        Dim FeatureNumber As Integer = i - position
                        key = FeatureNumber.ToString

                        ' The row offset serves as the ID when there is no PUMPID column. LOCATION
                        ' and FLOWTO supply the two node IDs.
                        Dim pumpID As String = key
                        Dim nodeID01 As String = String.Empty
                        Dim nodeID02 As String = String.Empty
                        Dim ptList As New List(Of TypeLib.unEdPoint)
                        Dim k As Integer
                        For k = 0 To HeaderLenght
                            arrHeader(k) = arrHeader(k).Trim
                            arrData(k) = arrData(k).Trim
                            Select Case arrHeader(k).ToUpper
                                Case "PUMPID"
                                    pumpID = arrData(k)
                                Case "LOCATION"
                                    nodeID01 = arrData(k)
                                Case "FLOWTO"
                                    nodeID02 = arrData(k)
                            End Select
                        Next

                        ' Only the LOCATION node is required. A missing FLOWTO node is tolerated.
                        If kUzel.Feature(nodeID01) IsNot Nothing Then

                            '---pokud tento první uzel existuje
                            ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)))

                            If kUzel.Feature(nodeID02) IsNot Nothing Then
                                '---pokud existuje i druhý uzel
                                ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID02).GraphicObject.Vertexes(0)))
                            Else
                                '---pokud neexistuje kam, dáme ho bodem na první
                                With kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)
                                    ' When the FLOWTO node is missing, a second vertex 10 units
                                    ' along X keeps a two-point segment. A node at (100, 50) gives
                                    ' a segment to (110, 50).
                                    ptList.Add(New TypeLib.unEdPoint(.X + 10, .Y, .Z))
                                End With
                            End If

                            ' Pumps use the same segment object type and style as links.
                            Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt, ptList)
                            Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, pumpID)
                            feature.Style = Style
                            kCerpadlo.FeatureAdd(feature)
                            If feature IsNot Nothing Then
                                Dim rowCerpadlo As System.Data.DataRow = feature.DataRow
                                Dim LinkTypeNo As Integer = 0
                                For k = 0 To HeaderLenght
                                    Select Case arrHeader(k).ToUpper
                                        Case "TYPENO"
                                            ' Implicit conversion: an empty or non-numeric value
                                            ' raises. Only 1 and 2 become the SubType; anything
                                            ' else gives -1.
                                            LinkTypeNo = arrData(k)
                                            '---1=fix speed,2=variable speed
                                            Select Case LinkTypeNo
                                                Case 1, 2
                                                    feature.SubType = LinkTypeNo
                                                Case Else
                                                    feature.SubType = -1
                                            End Select

                                        Case "DATASETID1"
                                            If arrData(k).Trim.Length > 0 Then
                                                'c_qh_nazev
                                                rowCerpadlo("c_qh_nazev") = arrData(k)
                                            End If

                                        Case "STARTLEVEL"
                                            If arrData(k).Trim.Length > 0 Then
                                                'zap_hladina
                                                rowCerpadlo("zap_hladina") = StringToNumber(arrData(k))
                                            End If
                                        Case "STOPLEVEL"
                                            If arrData(k).Trim.Length > 0 Then
                                                'vyp_hladina
                                                rowCerpadlo("vyp_hladina") = StringToNumber(arrData(k))
                                            End If

                                    End Select
                                Next

                                ' The from-connection is always set because LOCATION was checked
                                ' above. The to-connection is only set when FLOWTO resolved, so a
                                ' pump drawn with the offset vertex has no to-connection.
                                feature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID01)

                                If kUzel.Feature(nodeID02) IsNot Nothing Then
                                    feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID02)
                                End If

                                ' Pump rows get no profile adjustment. The timestamp is the last
                                ' value written.
                                rowCerpadlo("DATUM") = Date.Now

                            End If

                        End If

                    Else
                        If arrFileLines(i).Contains("EndSect") = True Then
                            position = i
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' Logged, and the pump section ends here.
            GlobalWriteError("unEdImportMOUSE:ReadSection_PUMPS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Reads WEIR rows into k_preliv as segments starting at their LOCATION node, using the same
    ''' geometry rule as pumps. The return value is the index of the closing EndSect.
    ''' </summary>
    Private Function ReadSection_WEIRS(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_weir_table"))

            Dim kPreliv As TypeLib.IFeatureTable = unEdService.Table("k_preliv")
            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' The header fixes the column positions for all WEIR rows after it.
                If arrFileLines(i).Contains("WEIRHeader =") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    HeaderLenght = arrHeader.Length - 1

                Else

                    If arrFileLines(i).Contains("WEIR =") = True Then

                        '---DAT radek rozsekat do pole Data
                        StartPosition = arrFileLines(i).IndexOf("=")
                        arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                        '---naplnim vyslednou tabulku
                        'k_preliv
                        Dim FeatureNumber As Integer = i - position
                        key = FeatureNumber.ToString

                        ' The row offset is the fallback ID. WEIRID, LOCATION and FLOWTO are
                        ' picked out in the first pass.
                        Dim weirID As String = key
                        Dim nodeID01 As String = String.Empty
                        Dim nodeID02 As String = String.Empty
                        Dim ptList As New List(Of TypeLib.unEdPoint)
                        Dim k As Integer
                        For k = 0 To HeaderLenght
                            arrHeader(k) = arrHeader(k).Trim
                            arrData(k) = arrData(k).Trim
                            Select Case arrHeader(k).ToUpper
                                Case "WEIRID"
                                    weirID = arrData(k)
                                Case "LOCATION"
                                    nodeID01 = arrData(k)
                                Case "FLOWTO"
                                    nodeID02 = arrData(k)
                            End Select
                        Next

                        ' Only the LOCATION node must exist. A missing FLOWTO node is replaced by
                        ' a vertex 10 units along X.
                        If kUzel.Feature(nodeID01) IsNot Nothing Then

                            '---pokud tento první uzel existuje
                            ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)))

                            If kUzel.Feature(nodeID02) IsNot Nothing Then
                                '---pokud existuje i druhý uzel
                                ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID02).GraphicObject.Vertexes(0)))
                            Else
                                '---pokud neexistuje kam, dáme ho bodem na první
                                With kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)
                                    ' Example: a LOCATION node at (200, 75) without a FLOWTO node
                                    ' gives a segment ending at (210, 75).
                                    ptList.Add(New TypeLib.unEdPoint(.X + 10, .Y, .Z))
                                End With
                            End If

                            Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt, ptList)
                            Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)

                            Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, weirID)
                            feature.Style = Style
                            kPreliv.FeatureAdd(feature)
                            If feature IsNot Nothing Then
                                Dim rowPreliv As System.Data.DataRow = feature.DataRow
                                Dim LinkTypeNo As Integer = 0
                                For k = 0 To HeaderLenght
                                    Select Case arrHeader(k).ToUpper
                                        ' The crest level is copied as a number into uroven_hrany.
                                        Case "CRESTLEVEL"
                                            If arrData(k).Trim.Length > 0 Then
                                                'uroven_hrany
                                                rowPreliv("uroven_hrany") = StringToNumber(arrData(k))
                                            End If

                                        Case "METHODNO"
                                            ' Implicit conversion of METHODNO. Method 1 maps to
                                            ' calculation type 6, method 2 to type 7, and anything
                                            ' else to -1.
                                            LinkTypeNo = arrData(k)
                                            '---1=triangular notch, 2=rectangular flat crest
                                            Select Case LinkTypeNo
                                                Case 1
                                                    ' triangular notch
                                                    rowPreliv("c_vypocet_typ") = 6 '=Q=Kd*zh^2.5
                                                Case 2
                                                    ' rectangular flat crest
                                                    rowPreliv("c_vypocet_typ") = 7 '= Q=c*A*zh^0.5
                                                Case Else
                                                    rowPreliv("c_vypocet_typ") = -1
                                            End Select

                                        ' DATASETID also decides c_profil_typ. A non-empty ID
                                        ' stores c_qh_nazev and type 3, and an empty field gives
                                        ' type 2. If the column is absent, neither is written.
                                        Case "DATASETID"
                                            If arrData(k).Trim.Length > 0 Then
                                                'c_qh_nazev
                                                rowPreliv("c_qh_nazev") = arrData(k)
                                                rowPreliv("c_profil_typ") = 3
                                            Else
                                                rowPreliv("c_profil_typ") = 2
                                            End If
                                        Case "CRESTWIDTH"
                                            If arrData(k).Trim.Length > 0 Then
                                                'sirka
                                                rowPreliv("sirka") = StringToNumber(arrData(k))
                                            End If
                                        Case "WEIRFLOWANGLE"
                                            ' The flow angle is converted with CInt. An angle of 0
                                            ' gives SubType 1, 90 gives SubType 2, and any other
                                            ' angle gives -1.
                                            Select Case CInt(arrData(k))
                                                Case 0
                                                    'side crest level
                                                    feature.SubType = 1
                                                Case 90
                                                    'acree fall
                                                    feature.SubType = 2
                                                Case Else
                                                    feature.SubType = -1
                                            End Select

                                        Case "WEIRCOEFFICIENT"
                                            If arrData(k).Trim.Length > 0 Then
                                                'vypocet_hodnota
                                                rowPreliv("vypocet_hodnota") = StringToNumber(arrData(k))
                                            End If

                                    End Select
                                Next

                                ' The from-connection is always set. The to-connection only when
                                ' FLOWTO resolved in k_uzel.
                                feature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID01)
                                If kUzel.Feature(nodeID02) IsNot Nothing Then
                                    feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID02)
                                End If
                                ' Weir rows get no AdjustDataOfProfileType call, so their
                                ' c_profil_typ stays as DATASETID set it.
                                rowPreliv("DATUM") = Date.Now

                            End If

                        End If

                    Else
                        If arrFileLines(i).Contains("EndSect") = True Then
                            position = i
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_WEIRS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Reads ORIFICE rows into k_otvor as segments between two existing nodes, then derives profile
    ''' size and name as for links. The return value is the index of the closing EndSect.
    ''' </summary>
    Private Function ReadSection_ORIFICES(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_orifice_table"))

            Dim kOtvor As TypeLib.IFeatureTable = unEdService.Table("k_otvor")
            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' The header fixes the column positions for all ORIFICE rows after it.
                If arrFileLines(i).Contains("ORIFICEHeader =") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    HeaderLenght = arrHeader.Length - 1

                Else

                    If arrFileLines(i).Contains("ORIFICE =") = True Then

                        '---DAT radek rozsekat do pole Data
                        StartPosition = arrFileLines(i).IndexOf("=")
                        arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                        '---naplnim vyslednou tabulku
                        'k_otvor
                        Dim FeatureNumber As Integer = i - position
                        key = FeatureNumber.ToString

                        ' The row offset is the fallback ID. ORIFICEID, FROMNODE and TONODE are
                        ' picked out in the first pass.
                        Dim weirID As String = key
                        Dim nodeID01 As String = String.Empty
                        Dim nodeID02 As String = String.Empty
                        Dim ptList As New List(Of TypeLib.unEdPoint)
                        Dim k As Integer
                        For k = 0 To HeaderLenght
                            arrHeader(k) = arrHeader(k).Trim
                            arrData(k) = arrData(k).Trim
                            Select Case arrHeader(k).ToUpper
                                Case "ORIFICEID"
                                    weirID = arrData(k)
                                Case "FROMNODE"
                                    nodeID01 = arrData(k)
                                Case "TONODE"
                                    nodeID02 = arrData(k)
                            End Select
                        Next

                        ' Unlike pumps and weirs, both end nodes must exist. Otherwise the row
                        ' creates nothing.
                        If kUzel.Feature(nodeID01) IsNot Nothing Then

                            '---pokud tento první uzel existuje
                            ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID01).GraphicObject.Vertexes(0)))

                            If kUzel.Feature(nodeID02) IsNot Nothing Then
                                '---pokud existuje i druhý uzel
                                ptList.Add(New TypeLib.unEdPoint(kUzel.Feature(nodeID02).GraphicObject.Vertexes(0)))
                                ' The segment joins the two node vertices, as for links.
                                Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.UsekObjekt, ptList)
                                Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)

                                Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, weirID)
                                feature.Style = Style
                                kOtvor.FeatureAdd(feature)
                                If feature IsNot Nothing Then
                                    Dim rowOtvor As System.Data.DataRow = feature.DataRow
                                    ' Every imported orifice gets SubType 1, whatever its columns
                                    ' hold.
                                    feature.SubType = 1
                                    Dim LinkTypeNo As Integer = 0
                                    For k = 0 To HeaderLenght
                                        Select Case arrHeader(k).ToUpper
                                            Case "TYPENO"
                                                ' Implicit conversion. TypeNo 1 becomes profile type
                                                ' 1 (DN naming in AdjustDataOfProfileType), 2
                                                ' becomes 0, and 3 becomes 4 (rectangle naming).
                                                ' Others become -1.
                                                LinkTypeNo = arrData(k)
                                                '---1=ProfileType is known by MOUSE export,3=ProfileType is unknown by MOUSE export
                                                Select Case LinkTypeNo
                                                    Case 1
                                                        rowOtvor("c_profil_typ") = 1
                                                    Case 2
                                                        rowOtvor("c_profil_typ") = 0 ' Channel
                                                    Case 3
                                                        rowOtvor("c_profil_typ") = 4 ' Channel
                                                    Case Else
                                                        rowOtvor("c_profil_typ") = -1
                                                End Select

                                            Case "CRSID"
                                                If arrData(k).Trim.Length > 0 Then
                                                    'c_profil_nazev
                                                    rowOtvor("c_profil_nazev") = arrData(k)
                                                End If
                                            ' DIAMETER and HEIGHT both write vyska. The later
                                            ' column in the header wins.
                                            Case "DIAMETER"
                                                If arrData(k).Trim.Length > 0 Then
                                                    'vyska
                                                    rowOtvor("vyska") = StringToNumber(arrData(k))
                                                End If
                                            Case "SCALEORWIDTH"
                                                If arrData(k).Trim.Length > 0 Then
                                                    'sirka
                                                    rowOtvor("sirka") = StringToNumber(arrData(k))
                                                End If
                                            Case "HEIGHT"
                                                If arrData(k).Trim.Length > 0 Then
                                                    'vyska
                                                    rowOtvor("vyska") = StringToNumber(arrData(k))
                                                End If

                                            ' INVERTLEVEL is stored as uroven_hrany.
                                            Case "INVERTLEVEL"
                                                If arrData(k).Trim.Length > 0 Then
                                                    'uroven_hrany
                                                    rowOtvor("uroven_hrany") = StringToNumber(arrData(k))
                                                End If

                                        End Select
                                    Next

                                    ' Both ends are known to exist here, so both connections are
                                    ' always set.
                                    feature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID01)
                                    feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID02)
                                    rowOtvor("DATUM") = Date.Now

                                    ' Example: TypeNo 3 with ScaleOrWidth 1.2 and Height 0.8 gives
                                    ' profile type 4 and the name RECT1200/800, or OBD1200/800
                                    ' when the language mark is CS.
                                    AdjustDataOfProfileType(rowOtvor)

                                End If

                            End If

                        End If
                    Else
                        ' EndSect closes the orifice section, and its index is returned to the
                        ' caller.
                        If arrFileLines(i).Contains("EndSect") = True Then
                            position = i
                            Exit For
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_ORIFICES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Walks the cross-section section and hands each [Cross_Section] block to the single-record
    ''' reader. The return value is the index of the section's own EndSect.
    ''' </summary>
    Private Function ReadSection_CROSS_SECTIONS(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_cross_sections"))

            ' Skips the marker line so the loop starts inside the section.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    ' The percentage is measured over the whole file, as in the other readers.
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                If arrFileLines(i).Contains("[Cross_Section]") = True Then

                    ' The block reader returns the index of the block's own EndSect. Continuing
                    ' from there means that inner EndSect is never mistaken for the end of the
                    ' outer section.
                    i = ReadSection_CROSS_SECTIONS_SingleRecord(arrFileLines, i)

                Else
                    ' Only an EndSect outside any block reaches this test, so it closes the whole
                    ' section.
                    If arrFileLines(i).Contains("EndSect") = True Then
                        position = i
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_CROSS_SECTIONS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Collects one cross-section block's ID, type, description and point list up to its EndSect.
    ''' If the ID is not yet in c_profil_nazev, it inserts the profile with encoded geometry and its
    ''' width and height. The return value is that EndSect's index.
    ''' </summary>
    Private Function ReadSection_CROSS_SECTIONS_SingleRecord(arrFileLines() As String, position As Integer) As Integer

        Try

            Dim cProfilNazev As TypeLib.IFeatureTable = unEdService.Table("c_profil_nazev")

            ' Skips the [Cross_Section] line itself.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim StartPosition As Integer = 0
            Dim crsId As String = String.Empty
            Dim typeNo As Integer = 0
            Dim description As String = String.Empty
            Dim height As New List(Of Double)
            Dim width As New List(Of Double)
            Dim profileDim As Double = 0
            Dim profileWidth As Double = 0
            ' Keys can come in any order within the block. Only the Data lines depend on order,
            ' because points are kept in the order they are read.
            For i = position To lenght

                If arrFileLines(i).Contains("CRSID =") = True Then
                    StartPosition = arrFileLines(i).IndexOf("=")
                    ' The ID keeps only the text after the first '=', trimmed and with quotes
                    ' removed.
                    crsId = arrFileLines(i).Substring(StartPosition + 1).Trim
                    crsId = crsId.Replace("'", String.Empty)
                Else
                    If arrFileLines(i).Contains("TypeNo =") = True Then
                        StartPosition = arrFileLines(i).IndexOf("=")
                        ' Implicit conversion of the trimmed text to Integer, so a non-numeric
                        ' TypeNo raises.
                        typeNo = arrFileLines(i).Substring(StartPosition + 1).Trim
                    Else
                        If arrFileLines(i).Contains("Description =") = True Then
                            StartPosition = arrFileLines(i).IndexOf("=")
                            description = arrFileLines(i).Substring(StartPosition + 1).Trim
                            description = description.Replace("'", String.Empty)
                        Else
                            ' The pattern includes a leading space before Data.
                            If arrFileLines(i).Contains(" Data =") = True Then
                                ' Splitting on both '=' and ',' leaves the key first. "  Data =
                                ' 0.25, 1.5" gives ["  Data ", " 0.25", " 1.5"], so element 1 goes
                                ' to height and element 2 to width.
                                Dim arrData() As String = arrFileLines(i).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                                height.Add(StringToNumber(arrData(1)))
                                width.Add(StringToNumber(arrData(2)))
                            Else
                                ' The block's own EndSect ends collection, and its index becomes
                                ' the return value.
                                If arrFileLines(i).Contains("EndSect") = True Then
                                    position = i
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Both measures are reset before the existence check that receives them.
            profileDim = 0
            profileWidth = 0

            'porovnam ze val do databaze
            If ProfileAlreadyExists(cProfilNazev, crsId, profileWidth, profileDim) = False Then
                'neexistuje, vloz data
                Dim geometry() As Byte = New Byte() {}
                ' A MOUSE TypeNo below 3 becomes in-house type 2, and 3 or more becomes type 1.
                ' After this, only the two branches below can run.
                If typeNo < 3 Then
                    '---profil typ 2
                    typeNo = 2
                Else
                    '---profil typ 1
                    typeNo = 1
                End If
                If typeNo = 1 Then
                    ' Buffer for a one-ring polygon in WKB layout: 1 byte order, 4 type, 4 ring
                    ' count, 4 point count and 16 bytes per coordinate pair. With 5 points that is
                    ' 9 + (4 + 80) = 93 bytes.
                    Dim byteCount As Integer = 9 + (4 + height.Count * 16)
                    ReDim geometry(0 To byteCount - 1)
                    StartPosition = 0
                    ' The polygon branch passes heights as the first array and widths as the
                    ' second, the reverse of the line-string branch below.
                    SetWKBPolygonToByteArray(height.ToArray, width.ToArray, StartPosition, geometry)
                    GetProfileWidthAndHeight(height.ToArray, width.ToArray, typeNo, profileWidth, profileDim)
                Else
                    If typeNo = 2 Then
                        ' A line string has no ring count: 1 + 4 + 4 header bytes plus 16 per
                        ' point. For 5 points that is 89 bytes.
                        Dim byteCount As Integer = 9 + height.Count * 16
                        ReDim geometry(0 To byteCount - 1)
                        StartPosition = 0
                        SetWKBLineStringToByteArray(width.ToArray, height.ToArray, StartPosition, geometry)
                        ' Width and height of the profile are computed from the same point arrays,
                        ' in the same order as used for the geometry.
                        GetProfileWidthAndHeight(width.ToArray, height.ToArray, typeNo, profileWidth, profileDim)
                    End If
                End If
                ' Only new IDs are inserted. An ID already present keeps its stored data, and the
                ' block is still consumed.
                InsertNewProfile(cProfilNazev, crsId, description, profileWidth, profileDim, geometry)
            Else
                'existuje, pouzij data z databaze
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_CROSS_SECTIONS_SingleRecord", ex, "")
        End Try

        ' After an exception this is the index after the block marker, unless the block's EndSect
        ' was reached.
        Return position

    End Function

    ''' <summary>
    ''' Walks the tabular-data section and hands each [DataSet] block to the single-record reader.
    ''' The return value is the index of the section's own EndSect.
    ''' </summary>
    Private Function ReadSection_TABULAR_DATA(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_table_data"))

            ' Skips the marker line.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                If arrFileLines(i).Contains("[DataSet]") = True Then

                    ' The returned index is the data set's own EndSect, so the outer EndSect test
                    ' below only sees the end of the whole section.
                    i = ReadSection_TABULAR_DATA_SingleRecord(arrFileLines, i)

                Else
                    ' Closes the tabular section and records its index for the caller.
                    If arrFileLines(i).Contains("EndSect") = True Then
                        position = i
                        Exit For
                    End If
                End If

            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_TABULAR_DATA", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Collects one data set's ID, type and value columns up to its EndSect. If the ID and in-house
    ''' type are not yet in c_data, it stores them as geometry or as Q-H data. The return value is
    ''' that EndSect's index.
    ''' </summary>
    Private Function ReadSection_TABULAR_DATA_SingleRecord(arrFileLines() As String, position As Integer) As Integer

        Try

            Dim cData As TypeLib.IFeatureTable = unEdService.Table("c_data")

            ' Skips the [DataSet] line itself.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim StartPosition As Integer = 0
            Dim dataSetId As String = String.Empty
            Dim typeNo As Integer = 0
            Dim arrY As New List(Of Double)
            Dim arrZ As New List(Of Double)
            Dim arrW As New List(Of Double)
            Dim relation As New structDataRelation
            For i = position To lenght

                ' Tested before the Data pattern. The data set ID keeps the trimmed text after
                ' '=', with quotes removed.
                If arrFileLines(i).Contains("DataSetID =") = True Then

                    StartPosition = arrFileLines(i).IndexOf("=")
                    dataSetId = arrFileLines(i).Substring(StartPosition + 1).Trim
                    dataSetId = dataSetId.Replace("'", String.Empty)

                Else
                    If arrFileLines(i).Contains("TypeNo =") = True Then

                        StartPosition = arrFileLines(i).IndexOf("=")
                        ' Implicit conversion to Integer, so a non-numeric TypeNo raises and the
                        ' data set is not stored.
                        typeNo = arrFileLines(i).Substring(StartPosition + 1).Trim

                    Else
                        ' This pattern also matches Data lines indented with spaces, because
                        ' Contains ignores the surrounding text.
                        If arrFileLines(i).Contains("Data =") = True Then

                            ' Splitting on '=' and ',' puts the key in element 0. "Data = 1.0,
                            ' 2.0, 3.0" gives four parts, with values in elements 1 to 3.
                            Dim arrData() As String = arrFileLines(i).Split(New String() {"=", ","}, StringSplitOptions.RemoveEmptyEntries)
                            arrY.Add(StringToNumber(arrData(1)))
                            arrZ.Add(StringToNumber(arrData(2)))
                            ' The third value goes into arrW only when the TypeNo line has already
                            ' been read as 31 and the row has exactly four parts. TypeNo must
                            ' therefore come before the Data lines, and arrW can be shorter than
                            ' arrY and arrZ when some rows have only two values.
                            If typeNo = 31 AndAlso arrData.Length = 4 Then
                                arrW.Add(StringToNumber(arrData(3)))
                            End If

                        Else
                            If arrFileLines(i).Contains("EndSect") = True Then
                                position = i
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            '---vratim in-house TypeNo, vychazi to podle prislusnych radek=pro geometrii nebo pro QH.
            Select Case typeNo
                ' MOUSE type numbers collapse to three in-house kinds. 31 becomes 1 (geometry with
                ' three columns), 2 and 5 become 2, and 1, 4 and 6 become 3. Anything else becomes
                ' 0, and the data set is dropped.
                Case 1
                    typeNo = 3
                Case 2
                    typeNo = 2
                Case 4
                    typeNo = 3
                Case 5
                    typeNo = 2
                Case 6
                    typeNo = 3
                Case 31
                    typeNo = 1
                Case Else
                    typeNo = 0
            End Select

            ' Type 0 means the data set is read but nothing is stored.
            If typeNo > 0 Then

                'porovnam ze val do databaze
                If StructDataAlreadyExists(cData, dataSetId, typeNo) = False Then

                    'neexistuje, vloz data
                    relation.TypeNo = typeNo
                    ' Imported data sets always get an empty description.
                    relation.Description = String.Empty

                    If typeNo = 1 Then
                        ' Geometry data receives all three columns, including arrW.
                        InsertNewGeometryData(cData, dataSetId, relation, arrY.ToArray, arrZ.ToArray, arrW.ToArray)
                    Else
                        If typeNo = 2 OrElse typeNo = 3 Then
                            ' Types 2 and 3 are both stored through the Q-H insert with the first
                            ' two columns only. The type number in relation tells them apart.
                            InsertNewQHData(cData, dataSetId, relation, arrY.ToArray, arrZ.ToArray)
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_TABULAR_DATA_SingleRecord", ex, "")
        End Try

        ' After an exception this is the index after the [DataSet] line, unless its EndSect was
        ' reached.
        Return position

    End Function

    '#####################################################################################################################
    'POMOCNE SUBY A FUNKCE

    Friend Sub AdjustDataOfProfileType(ByRef new_row As DataRow)

        Try

            ' Derives sirka and c_profil_nazev from vyska, and from sirka for type 4, according to
            ' c_profil_typ. Names use the dimensions multiplied by 1000 and rounded with CInt. The
            ' link and orifice readers call it after all columns are filled.
            Dim valA As Double = 0
            Dim valB As Double = 0
            ' A row whose c_profil_typ is still DBNull makes CInt raise. The Catch logs it and the
            ' row keeps its values.
            Select Case CInt(new_row("c_profil_typ"))
                Case 1
                    'kruh, vyska = sirka = prumer/1000
                    valA = CDbl(new_row("vyska"))
                    new_row("sirka") = valA
                    ' Example: vyska 0.3 gives sirka 0.3 and the name DN300. CInt rounds halves to
                    ' even, so a value of 250.5 after scaling gives 250.
                    new_row("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * valA))
                Case 2
                    'vajce, vyska = prumer/1000
                    valA = CDbl(new_row("vyska"))
                    ' Width is two thirds of the height. Example: vyska 1.5 gives sirka 1.0 and
                    ' the name 1000/1500.
                    valB = valA * (2 / 3)
                    new_row("sirka") = valB
                    new_row("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * valB), CInt(1000 * valA))
                Case 3
                    'trouba, vyska = prumer/1000
                    valB = CDbl(new_row("vyska"))
                    ' Here the stored vyska becomes the width, and the new height is 1.268 times
                    ' half of it. Example: 0.8 gives sirka 0.8, vyska 0.5072 and the name 800/507.
                    valA = 1.268 * (valB / 2)
                    new_row("sirka") = valB
                    new_row("vyska") = valA
                    new_row("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * valB), CInt(1000 * valA))
                ' Type 4 keeps both stored measures and only builds the name, width first. CDbl of
                ' a DBNull sirka raises and is logged.
                Case 4
                    '---pro obdelno delam prohozenej nazev /100 a /1000
                    valA = CDbl(new_row("vyska"))
                    valB = CDbl(new_row("sirka"))
                    ' Only the prefix depends on the language mark. Example: sirka 2 and vyska 1.5
                    ' give OBD2000/1500 for CS and RECT2000/1500 otherwise.
                    If unEdService.GetLanguageMark.Equals("CS") Then
                        new_row("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * valB), CInt(1000 * valA))
                    Else
                        new_row("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(1000 * valB), CInt(1000 * valA))
                    End If

                ' Types -1 and 0, and any value not listed, leave the row unchanged.
                Case -1
                    '---nic
                Case 0
                    '---nic
            End Select

        Catch ex As Exception
            ' Logged, and the row keeps whatever values were written before the failure.
            GlobalWriteError("unEdImportMOUSE:AdjustDataOfProfileType", ex, "")
        End Try

    End Sub

    '#####################################################################################################################
    'SEKCE PRO HGF SOUBORY

    Friend Sub OpenHGFFile(strFile As String)

        Try

            ' Same file-reading and empty-file rule as OpenUNDFile. A null array or a single-line
            ' file does nothing.
            Dim arrFileLines() As String = GetTextFileContentAsStringArray(strFile)
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                Dim i As Integer
                For i = 0 To arrFileLines.Length - 1
                    ' Only the catchment section is imported, and Exit For ends the scan after it,
                    ' so markers later in the file are never reached.
                    If arrFileLines(i).Contains("[MOUSE_Catchments]") = True Then
                        i = ReadSection_MOUSE_Catchments(arrFileLines, i)
                        Exit For
                    Else
                        ' These markers are recognised but nothing is read. Their lines fall
                        ' through and the scan goes on to the next line.
                        If arrFileLines(i).Contains("[MOUSE_RDII]") = True Then
                        Else
                            If arrFileLines(i).Contains("[Model_A]") = True Then
                            Else
                                If arrFileLines(i).Contains("[Model_B]") = True Then
                                Else
                                    If arrFileLines(i).Contains("[Model_C]") = True Then
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:OpenHGFFile", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Reads catchment rows into povodi as square polygons centred on their node, sized from CAREA.
    ''' The return value is the index of the closing EndSect.
    ''' </summary>
    Private Function ReadSection_MOUSE_Catchments(arrFileLines() As String, position As Integer) As Integer

        Try

            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"))

            ' povodi receives the catchments, and k_uzel is only read to place them.
            Dim kPovodi As TypeLib.IFeatureTable = unEdService.Table("povodi")
            Dim kUzel As TypeLib.IFeatureTable = unEdService.Table("k_uzel")

            ' Skips the marker line.
            position += 1

            Dim lenght As Integer = arrFileLines.Length - 1
            Dim i As Integer
            Dim progress As Integer = 0
            Dim StartPosition As Integer = 0
            Dim HeaderLenght As Integer = 0
            Dim key As String = String.Empty
            Dim value As String = String.Empty
            Dim arrHeader() As String = Nothing
            Dim arrData() As String = Nothing
            Dim carea As Double = 0
            Dim cradius As Double = 0

            For i = position To lenght

                '---nastavim posuvnik v progressbaru
                If CInt(100 * i / (lenght + 1)) <> progress Then
                    ' The percentage is measured over the whole file, as in the UND readers.
                    progress = CInt(100 * i / (lenght + 1))
                    unEdService.ProgressValue(progress)
                End If

                If arrFileLines(i).Contains("// Line") = True Then

                    '---HDR radek rozsekat do pole Header
                    StartPosition = arrFileLines(i).IndexOf("=")
                    ' Any line containing "// Line" is treated as a header. If it has no '=',
                    ' IndexOf gives -1 and Substring(0) keeps the whole line, so its
                    ' comma-separated words become the column names.
                    arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                    HeaderLenght = arrHeader.Length - 1

                Else

                    ' A LineHeader row replaces whatever header an earlier comment line supplied.
                    If arrFileLines(i).Contains("LineHeader =") = True Then

                        '---HDR radek rozsekat do pole Header
                        StartPosition = arrFileLines(i).IndexOf("=")
                        arrHeader = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")
                        HeaderLenght = arrHeader.Length - 1

                    Else

                        ' Tested after the two header patterns, so header lines never reach here.
                        If arrFileLines(i).Contains("Line =") = True Then

                            '---DAT radek rozsekat do pole Data
                            StartPosition = arrFileLines(i).IndexOf("=")
                            arrData = arrFileLines(i).Substring(StartPosition + 1).Replace("'", String.Empty).Split(",")

                            '---naplnim vyslednou tabulku
                            'povodi
                            Dim FeatureNumber As Integer = i - position
                            ' The row offset is the fallback ID when there is no CATCHMENTID or
                            ' CNAME column.
                            key = FeatureNumber.ToString

                            Dim catchmentID As String = key
                            Dim nodeID As String = String.Empty
                            ' The area is reset per row, so a row without a CAREA column keeps 0
                            ' and is skipped below.
                            carea = 0
                            Dim ptList As New List(Of TypeLib.unEdPoint)
                            Dim k As Integer
                            For k = 0 To HeaderLenght
                                arrHeader(k) = arrHeader(k).Trim
                                arrData(k) = arrData(k).Trim
                                Select Case arrHeader(k).ToUpper
                                    Case "CATCHMENTID", "CNAME"
                                        ' Both CATCHMENTID and CNAME write the ID, and LOCATION
                                        ' and MANNAME both write the node. If both columns of a
                                        ' pair are present, the later one wins.
                                        catchmentID = arrData(k)
                                    Case "LOCATION", "MANNAME"
                                        nodeID = arrData(k)
                                    Case "CAREA"
                                        carea = CDbl(StringToNumber(arrData(k)))
                                    Case Else

                                End Select
                            Next

                            ' A catchment is created only when its node exists and its area is
                            ' positive. Other rows are dropped without a message.
                            If kUzel.Feature(nodeID) IsNot Nothing Then

                                If carea > 0 Then
                                    'takovy je to ctverec v [m2] generovany v miste K_UZEL
                                    cradius = Math.Sqrt(10000 * carea) / 2
                                    With kUzel.Feature(nodeID).GraphicObject.Vertexes(0)
                                        ' Five points go clockwise from the top-left corner, and
                                        ' the last point repeats the first to close the ring.
                                        ptList.Add(New TypeLib.unEdPoint(.X - cradius, .Y + cradius, .Z))
                                        ptList.Add(New TypeLib.unEdPoint(.X + cradius, .Y + cradius, .Z))
                                        ptList.Add(New TypeLib.unEdPoint(.X + cradius, .Y - cradius, .Z))
                                        ptList.Add(New TypeLib.unEdPoint(.X - cradius, .Y - cradius, .Z))
                                        ptList.Add(New TypeLib.unEdPoint(.X - cradius, .Y + cradius, .Z))
                                    End With

                                    Dim GraphicObject As TypeLib.IGraphicObject = objFactory.GetNewGraphicObject(TypeLib.enumGraphicObjectType.enumPolygon, ptList)
                                    Dim Style As TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.enumPolygon)

                                    ' The feature is created under the catchment ID, with the row
                                    ' offset as its feature number.
                                    Dim feature As TypeLib.IFeature = objFactory.GetNewFeature(GraphicObject, i - position, catchmentID)
                                    feature.Style = Style
                                    kPovodi.FeatureAdd(feature)
                                    If feature IsNot Nothing Then
                                        Dim rowPovodi As System.Data.DataRow = feature.DataRow
                                        For k = 0 To HeaderLenght
                                            Select Case arrHeader(k).ToUpper
                                                ' Type columns are recognised but not stored.
                                                Case "TYPENO", "MTYPE"

                                                Case "INHAB"
                                                    If arrData(k).Trim.Length > 0 Then
                                                        ' Converted with CInt, so a non-numeric count raises
                                                        ' and ends this reader.
                                                        rowPovodi("obyvatel") = CInt(arrData(k))
                                                    End If

                                                Case "A_IAREA"
                                                    If arrData(k).Trim.Length > 0 Then
                                                        ' The percentage field is divided by 100. For
                                                        ' example, 35 gives kf 0.35.
                                                        rowPovodi("kf") = (CDbl(StringToNumber(arrData(k))) / 100)
                                                    End If

                                                Case Else

                                            End Select
                                        Next

                                        ' plocha stores the CAREA value as read, not the scaled
                                        ' area of the drawn square.
                                        rowPovodi("plocha") = carea

                                        ' Only a to-connection is set, pointing at the node the
                                        ' square is centred on.
                                        feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID)

                                    End If
                                End If
                            End If

                        Else
                            ' EndSect ends the catchment section, and its index goes back to
                            ' OpenHGFFile, which stops scanning anyway.
                            If arrFileLines(i).Contains("EndSect") = True Then
                                position = i
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportMOUSE:ReadSection_MOUSE_Catchments", ex, "")
        End Try

        ' After an exception this is the marker index plus one, unless EndSect was reached.
        Return position

    End Function

End Module
