''' <summary>
''' Builds the two text files of a MOUSE model export, a UND file for the drainage network and an
''' HGF file for runoff settings, from tables reached through unEdExportMain.unEdService. Each Save
''' routine switches the thread to the invariant culture, joins section strings in a fixed order and
''' writes them with one StreamWriter. Network sections write a header, reparse it into column keys
''' and pass those keys to a per-feature line builder, so values stay in header order. Data sets
''' decoded from stored blobs are linked to pumps, weirs and links by name. Every function logs its
''' own exceptions and returns partial text.
''' </summary>
Module unEdExportMOUSE

    'UND Soubor
    Public Sub SaveUNDFile(ByVal strFileName As String)
        ' A comma parts the values, so the numbers are written under the invariant culture (1.5)
        ' and the caller's culture is set back after.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try

            ' The whole file is assembled in memory before anything touches the disk. Each section
            ' function catches its own errors and still returns the text it built up to that
            ' point, so a failing section does not stop the file from being written; it only
            ' shortens that section.
            Dim strData As New Text.StringBuilder

            'HEADER
            strData.AppendLine("[MOUSE_OPTIONS]")
            strData.AppendLine("  SYNTAX_VERSION = 1")
            strData.AppendLine("  LENGTH_TYPE = 1")
            strData.AppendLine("EndSect  // MOUSE_OPTIONS")
            strData.AppendLine()

            'MOUSE_NODES
            strData.Append(GetUNDSectionMouseNodes)
            ' The network sections follow in a fixed order: nodes, links, pumps, weirs, orifices,
            ' then cross sections. Link and orifice rows name cross sections through CRSID, and
            ' node, pump and weir rows name data sets that appear further down in
            ' MOUSE_TABULAR_DATA, so these references resolve within the same file.
            strData.Append(GetUNDSectionMouseLinks)
            strData.Append(GetUNDSectionMousePumps)
            strData.Append(GetUNDSectionMouseWeirs)
            strData.Append(GetUNDSectionMouseOrifices)
            strData.Append(GetUNDSectionMouseCrossSections)
            ' The sections written inline here carry only their syntax and unit settings. Boundary
            ' connections get a column header but no rows, and nothing in the data tables is read
            ' for any of them.
            strData.AppendLine("[MOUSE_PASSIVE_CONTROL]")
            strData.AppendLine("  SYNTAX_VERSION = 1")
            strData.AppendLine("  UNIT_TYPE = 1")
            strData.AppendLine("EndSect  // MOUSE_PASSIVE_CONTROL")
            strData.AppendLine()
            strData.AppendLine("[MOUSE_HYDRAULIC_PARAMETERS]")
            strData.AppendLine("  SYNTAX_VERSION = 1")
            strData.AppendLine("  MANNING_TYPE = 1")
            strData.AppendLine("EndSect  // MOUSE_HYDRAULIC_PARAMETERS")
            strData.AppendLine()
            ' Tabular data sets come after the hydraulic-parameter section. Their DataSetID values
            ' are the names referenced by the DATASETID columns of nodes, pumps and weirs above.
            strData.Append(GetUNDSectionMouseTabularData)
            strData.AppendLine("[MOUSE_BOUNDARY_CONNECTIONS]")
            strData.AppendLine("  SYNTAX_VERSION = 2")
            strData.AppendLine("  UNIT_TYPE = 1")
            strData.AppendLine("  MBCHeader = 'BCID', 'DATABASEID', 'TIMESERIESID', 'NODE1ID', 'NODE2ID', 'TYPENO', 'CONNECTNO', 'BCTYPENO', 'C_STARTFROM', 'C_STARTTIME', 'C_VALUE', 'COMP_FRAC_ID'")
            strData.AppendLine("EndSect  // MOUSE_BOUNDARY_CONNECTIONS")
            strData.AppendLine()
            strData.AppendLine("[MOUSE_COMMENTS]")
            strData.AppendLine("  SYNTAX_VERSION = 1")
            strData.AppendLine("EndSect  // MOUSE_COMMENTS")
            strData.AppendLine()

            'Zápis do souboru
            Using swData As New IO.StreamWriter(strFileName)
                ' StreamWriter opened on a path with no encoding argument writes UTF-8 without a
                ' byte order mark, so Czech characters in IDs, names or descriptions are kept.
                swData.Write(strData.ToString)
                swData.Close()
            End Using

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller gets no failure signal apart
            ' from the log entry.
            GlobalWriteError("unEdExportMOUSE:SaveUNDFile", ex, "")
        End Try
        ' This sits after the Try block, so the caller's culture comes back both after a
        ' successful write and after a logged exception.
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub
    ''' <summary>
    ''' Produces the MOUSE_NODES section with one NODE line per enabled k_uzel feature. An empty
    ''' list or a Nothing result still yields the header and EndSect lines.
    ''' </summary>
    Private Function GetUNDSectionMouseNodes() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_NODES]")
            builder.AppendLine("  SYNTAX_VERSION = 2")
            builder.AppendLine("  UNIT_TYPE = 1")
            ' The header text is both written to the file and turned into the column keys for the
            ' line builder. For example, "  NODEHeader = 'NODEID', 'TYPENO'" loses its quotes and
            ' spaces to become "NODEHeader=NODEID,TYPENO". The part after '=' is kept and split
            ' into NODEID and TYPENO. Adding, removing or reordering a name here therefore changes
            ' the written rows in step with the header.
            Dim sHeader As String = "  NODEHeader = 'NODEID', 'TYPENO', 'X', 'Y', 'DIAMETER', 'INVERTLEVEL', 'GROUNDLEVEL', 'WATERLEVEL', 'CRITICALLEVEL', 'OUTLETSHAPENO', 'DATASETID', 'RMNODETYPENO', 'RMPRESSURELEVEL', 'TOPTYPENO', 'BUFFERPRESSLEVEL', 'RELWEIRCOEFF'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            ' Only features that match the ENABLED=True filter are exported. The list can come
            ' back as Nothing, which the next line checks before counting.
            Dim colUzly As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_uzel").SelectFeatures("ENABLED=True")
            If Not colUzly Is Nothing AndAlso colUzly.Count > 0 Then
                For i As Integer = 0 To colUzly.Count - 1
                    builder.AppendLine(GetUNDLineMouseNodes(colUzly.Item(i), arrHeader))
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_NODES")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseNodes", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Writes one NODE line by walking the column keys in order and appending one value per key.
    ''' Only the NODEID case writes without a leading comma, and every other case starts with ', ',
    ''' so NODEID must stay the first key. Keys with no case, such as CRITICALLEVEL or
    ''' RMPRESSURELEVEL, fall to Case Else and leave an empty field, so the number of values always
    ''' matches the number of header names.
    ''' </summary>
    Private Function GetUNDLineMouseNodes(ByVal uzel As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then
                Dim dDia As Double = 0

                builder.Append("  NODE = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "NODEID"
                            builder.Append($"'{uzel.sellaTiaID}'")
                        Case "TYPENO"
                            ' TYPENO is the first character of the subtype's text form, which for
                            ' three-digit subtypes is the hundreds digit. For example, 215 gives 2
                            ' and 310 gives 3.
                            builder.Append($", {uzel.SubType.ToString.Substring(0, 1)}")
                        Case "X"
                            ' X and Y both come from the first vertex of the node's graphic object
                            ' and are written with two decimals.
                            builder.Append($", {uzel.GraphicObject.Vertex(0).X:#0.00}")
                        Case "Y"
                            builder.Append($", {uzel.GraphicObject.Vertex(0).Y:#0.00}")
                        Case "DIAMETER"
                            ' The diameter comes from unEdExportMikeUrban.GetNodeDiameterWidth, so
                            ' it is calculated there rather than read from a column of the node.
                            dDia = unEdExportMikeUrban.GetNodeDiameterWidth(uzel)
                            builder.Append($", {dDia:#0.00}")
                        Case "INVERTLEVEL"
                            ' A DBNull dno is written as an empty field, not as zero. The #0.00
                            ' format only takes effect when the stored value is numeric.
                            If uzel.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {uzel.DataRow.Item("dno"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "GROUNDLEVEL"
                            If uzel.DataRow.Item("teren").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {uzel.DataRow.Item("teren"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "WATERLEVEL"
                            ' Only subtypes of 300 and above get a water level, placed 0.5 below
                            ' dno; for example, dno 245.30 gives 244.80. Lower subtypes, and nodes
                            ' with no dno, leave the field empty.
                            If uzel.SubType >= 300 Then
                                If uzel.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                    Dim dDNO_ As Double = CType(uzel.DataRow.Item("dno"), Double)
                                    builder.Append($", {dDNO_ - 0.5:#0.00}")
                                Else
                                    builder.Append($", ")
                                End If
                            Else
                                builder.Append($", ")
                            End If
                        Case "OUTLETSHAPENO"
                            ' OUTLETSHAPENO is always 4, and TOPTYPENO, BUFFERPRESSLEVEL and
                            ' RELWEIRCOEFF are always 1, whatever the node's data holds.
                            builder.Append($", 4")
                        Case "DATASETID"
                            ' Subtypes 200 to 299 name a data set after the node's own sellaTiaID.
                            ' The basin-geometry block takes its DataSetID from a c_data nazev and
                            ' looks that same text up in k_uzel, so the two meet when a c_data row
                            ' carries the node's ID. All other subtypes write ''.
                            If 199 < uzel.SubType AndAlso uzel.SubType < 300 Then
                                builder.Append($", '{uzel.sellaTiaID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TOPTYPENO", "BUFFERPRESSLEVEL", "RELWEIRCOEFF"
                            builder.Append($", 1")
                        Case Else
                            builder.Append($", ")
                    End Select
                Next

            End If

        Catch ex As Exception
            ' After an exception, the partly built line is still returned and appended by the
            ' section. One bad feature therefore produces a truncated row rather than stopping the
            ' export; the other line builders behave the same way.
            GlobalWriteError("unEdExportMOUSE:GetUNDLineMouseNodes", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Follows the same header-driven pattern as the node section, applied to enabled k_usek
    ''' features.
    ''' </summary>
    Private Function GetUNDSectionMouseLinks() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_LINKS]")
            builder.AppendLine("  SYNTAX_VERSION = 3")
            builder.AppendLine("  UNIT_TYPE = 1")
            Dim sHeader As String = "  LINKHeader = 'LINKID', 'FROMNODE', 'TONODE', 'TYPENO', 'CRSID', 'SCALINGTYPENO', 'DIAMETER', 'SCALEORWIDTH', 'HEIGHT', 'MATERIALNO', 'UPLEVEL', 'DWLEVEL', 'INFILTRATION', 'SPECIFIEDLENGTH', 'RMAPPROACHNO', 'TOPOGRAPHYID', 'MAXDX'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            Dim colUseky As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_usek").SelectFeatures("ENABLED=True")
            If Not colUseky Is Nothing AndAlso colUseky.Count > 0 Then
                For i As Integer = 0 To colUseky.Count - 1
                    builder.AppendLine(GetUNDLineMouseLinks(colUseky.Item(i), arrHeader))
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_LINKS")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseLinks", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetUNDLineMouseLinks(ByVal usek As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then
                Dim iSubTypeUsek As Integer = -1

                ' c_profil_typ is read once, before the column loop. A DBNull leaves -1, which
                ' matches none of the numbered cases, so such a link gets TYPENO 1, an empty CRSID
                ' and a scale of 1.
                If usek.DataRow.Item("c_profil_typ").GetType IsNot GetType(DBNull) Then
                    iSubTypeUsek = CType(usek.DataRow.Item("c_profil_typ"), Integer)
                End If

                builder.Append("  LINK = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "LINKID"
                            builder.Append($"'{usek.sellaTiaID}'")
                        Case "FROMNODE"
                            ' FROMNODE and TONODE take the FeatureID of the link's connections. A
                            ' missing connection or an empty ID writes '', which keeps the row's
                            ' column count intact.
                            If usek.FromConnection IsNot Nothing AndAlso usek.FromConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{usek.FromConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TONODE"
                            If usek.ToConnection IsNot Nothing AndAlso usek.ToConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{usek.ToConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TYPENO"
                            ' Profile types are remapped, not copied: 0 gives 2, 1 gives 1, 2
                            ' gives 5, 3 gives 4 and 4 gives 3. Any other value, including -1 for
                            ' DBNull, gives 1.
                            Select Case iSubTypeUsek
                                Case 0

                                    builder.Append($", 2")

                                Case 1

                                    builder.Append($", 1")

                                Case 2

                                    builder.Append($", 5")

                                Case 3

                                    builder.Append($", 4")

                                Case 4

                                    builder.Append($", 3")

                                Case Else

                                    builder.Append($", 1")

                            End Select
                        Case "CRSID"
                            ' Only profile type 0 names a cross section, using the link's
                            ' c_profil_nazev text. For CRSID to match a block in
                            ' MOUSE_CROSS_SECTIONS, that text must equal a nazev in the
                            ' c_profil_nazev table.
                            If iSubTypeUsek = 0 Then
                                If usek.DataRow.Item("c_profil_nazev").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", '{usek.DataRow.Item("c_profil_nazev")}'")
                                Else
                                    builder.Append($", ''")
                                End If
                            Else
                                builder.Append($", ''")
                            End If
                        ' DIAMETER and HEIGHT both read vyska with three decimals, so whenever
                        ' vyska is set a link's diameter and height are written equal.
                        Case "DIAMETER"
                            '* výška čtverce, výška kruhového profilu (jinak violka)
                            If usek.DataRow.Item("vyska").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {usek.DataRow.Item("vyska"):#0.000}")
                            Else
                                builder.Append($", ")
                            End If
                        ' Only profile type 4 takes its width from sirka. Every other type, and a
                        ' type 4 link with no sirka, writes 1 as the scale factor.
                        Case "SCALEORWIDTH"
                            '* šířka (jen u zakrytých profilů a u lichoběžníkového otevřeného),
                            '* scale factor (jen u ostatních profilů)
                            If iSubTypeUsek = 4 Then
                                If usek.DataRow.Item("sirka").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", {usek.DataRow.Item("sirka"):#0.000}")
                                Else
                                    builder.Append($", 1")
                                End If
                            Else
                                builder.Append($", 1")
                            End If
                        Case "HEIGHT"
                            '* výška profilů (několik typů otevřených), sagita oblouku (jen u typu oblouk)
                            If usek.DataRow.Item("vyska").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {usek.DataRow.Item("vyska"):#0.000}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "MATERIALNO"
                            If usek.DataRow.Item("c_material").GetType IsNot GetType(DBNull) Then
                                ' The material text is upper-cased under the invariant culture set
                                ' by SaveUNDFile, which also upper-cases Czech letters, so 'žb'
                                ' matches 'ŽB'. It is then matched against Czech abbreviations,
                                ' digits and English names; for example, 'pvc' gives 4 and
                                ' 'kamenina' gives 6. Text that matches nothing gives 8, while a
                                ' DBNull material gives 2.
                                Select Case usek.DataRow.Item("c_material").ToString.ToUpper
                                    Case "ŽB", "ŽELEZOBETON"
                                        builder.Append($", 1")
                                    Case "BE", "BETON", "VIA"
                                        builder.Append($", 2")
                                    Case "PLAST", "PVC", "PP", "POLYPROPYLEN", "PE", "POLYETYLEN"
                                        builder.Append($", 4")
                                    Case "OC", "OCEL", "LT", "LITINA"
                                        builder.Append($", 5")
                                    Case "K", "KAM", "KAMENINA"
                                        builder.Append($", 6")
                                    Case "ZD", "ZDIVO", "ZDENY", "ZDĚNÝ", "ZED", "ZEĎ"
                                        builder.Append($", 7")
                                    Case "1", "MATERIAL_1", "SMOOTH_CONCRETE", "SMOOTH CONCRETE", "CONCRETE (SMOOTH)"
                                        builder.Append($", 1")
                                    Case "2", "MATERIAL_2", "NORMAL_CONCRETE", "NORMAL CONCRETE", "CONCRETE (NORMAL)"
                                        builder.Append($", 2")
                                    Case "3", "MATERIAL_3", "ROUGH_CONCRETE", "ROUGH CONCRETE", "CONCRETE (ROUGH)"
                                        builder.Append($", 3")
                                    Case "4", "MATERIAL_4", "PLASTIC"
                                        builder.Append($", 4")
                                    Case "5", "MATERIAL_5", "IRON", "CAST_IRON", "CAST IRON", "IRON (CAST)", "WROUGHT_IRON", "WROUGHT IRON", "IRON (WROUGHT)"
                                        builder.Append($", 5")
                                    Case "6", "MATERIAL_6", "CERAMICS"
                                        builder.Append($", 6")
                                    Case "7", "MATERIAL_7", "STONE", "CEMENT_MORTAR", "CEMENT MORTAR"
                                        builder.Append($", 7")
                                    Case Else
                                        builder.Append($", 8")
                                End Select
                            Else
                                builder.Append($", 2")
                            End If
                        Case "UPLEVEL"
                            ' The upstream and downstream levels come straight from vtok and vytok
                            ' with two decimals. A DBNull leaves the field empty; the level is not
                            ' derived from the end nodes.
                            If usek.DataRow.Item("vtok").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {usek.DataRow.Item("vtok"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "DWLEVEL"
                            If usek.DataRow.Item("vytok").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {usek.DataRow.Item("vytok"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        ' INFILTRATION is always 0, SCALINGTYPENO and RMAPPROACHNO are always 1,
                        ' and TOPOGRAPHYID is always empty. SPECIFIEDLENGTH and MAXDX have no case
                        ' and stay blank.
                        Case "INFILTRATION"
                            builder.Append($", 0")
                        Case "SCALINGTYPENO", "RMAPPROACHNO"
                            builder.Append($", 1")
                        Case "TOPOGRAPHYID"
                            builder.Append($", ''")
                        Case Else
                            builder.Append($", ")
                    End Select
                Next

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDLineMouseLinks", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Follows the same header-driven pattern over enabled k_cerpadlo features, with PUMPID as the
    ''' first key and therefore the one value written without a leading comma.
    ''' </summary>
    Private Function GetUNDSectionMousePumps() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_PUMPS]")
            builder.AppendLine("  SYNTAX_VERSION = 2")
            builder.AppendLine("  UNIT_TYPE = 1")
            Dim sHeader As String = "  PUMPHeader = 'PUMPID', 'LOCATION', 'FLOWTO', 'TYPENO', 'DATASETID1', 'OFFSETLEVEL', 'STARTLEVEL', 'STOPLEVEL', 'CONTROLTYPENO', 'ACCTIME', 'DECTIME', 'MINTIMEPUMPOFF', 'MINTIMEPUMPON', 'MAXSTARTLEVEL', 'MINSTOPLEVEL', 'DATASETID2', 'WETWELLSETPOINT'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            Dim colCerpadla As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_cerpadlo").SelectFeatures("ENABLED=True")
            If Not colCerpadla Is Nothing AndAlso colCerpadla.Count > 0 Then
                For i As Integer = 0 To colCerpadla.Count - 1
                    builder.AppendLine(GetUNDLineMousePumps(colCerpadla.Item(i), arrHeader))
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_PUMPS")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMousePumps", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetUNDLineMousePumps(ByVal k_cerpadlo As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then
                Dim uzelFromCerpadlo As sellaTia.TypeLib.IFeature = Nothing

                ' The node at the pump's from-connection is looked up once, before the loop, so
                ' its dno can supply default start and stop levels. Without a from-connection, or
                ' if the lookup returns Nothing, those defaults are left empty.
                If k_cerpadlo.FromConnection IsNot Nothing AndAlso k_cerpadlo.FromConnection.FeatureID.Length > 0 Then
                    uzelFromCerpadlo = unEdExportMain.unEdService.Table("k_uzel").Feature(k_cerpadlo.FromConnection.FeatureID)
                End If

                builder.Append("  PUMP = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "PUMPID"
                            builder.Append($"'{k_cerpadlo.sellaTiaID}'")
                        Case "LOCATION"
                            If k_cerpadlo.FromConnection IsNot Nothing AndAlso k_cerpadlo.FromConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_cerpadlo.FromConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "FLOWTO"
                            If k_cerpadlo.ToConnection IsNot Nothing AndAlso k_cerpadlo.ToConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_cerpadlo.ToConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TYPENO"
                            ' Every pump gets TYPENO 2 and OFFSETLEVEL 0.
                            builder.Append($", 2")
                        Case "DATASETID1"
                            ' DATASETID1 is the pump's c_qh_nazev text.
                            ' GetUNDBlockMouseTabularDataQHRelation searches enabled pumps on this
                            ' same column to decide that a c_data row is a pump relation with
                            ' TypeNo 2, so renaming the column affects both places.
                            If k_cerpadlo.DataRow.Item("c_qh_nazev").GetType IsNot GetType(DBNull) Then
                                builder.Append($", '{k_cerpadlo.DataRow.Item("c_qh_nazev")}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "OFFSETLEVEL"
                            builder.Append($", 0")
                        Case "STARTLEVEL", "MAXSTARTLEVEL"
                            ' STARTLEVEL and MAXSTARTLEVEL share one value: zap_hladina when it is
                            ' set, otherwise the from-node's dno plus 2. For example, dno 240.00
                            ' gives 242.00.
                            If k_cerpadlo.DataRow.Item("zap_hladina").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_cerpadlo.DataRow.Item("zap_hladina"):#0.00}")
                            Else
                                'pokud není hodnota nastavena
                                'default
                                If uzelFromCerpadlo IsNot Nothing Then
                                    If uzelFromCerpadlo.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                        '2m od dna
                                        builder.Append($", {2 + CType(uzelFromCerpadlo.DataRow.Item("dno"), Double):#0.00}")
                                    Else
                                        builder.Append($", ")

                                    End If
                                Else
                                    builder.Append($", ")
                                End If
                            End If
                        Case "STOPLEVEL", "MINSTOPLEVEL"
                            ' STOPLEVEL and MINSTOPLEVEL share vyp_hladina in the same way, or
                            ' fall back to dno plus 0.5. With dno 240.00 the defaults give a start
                            ' level of 242.00 above a stop level of 240.50.
                            If k_cerpadlo.DataRow.Item("vyp_hladina").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_cerpadlo.DataRow.Item("vyp_hladina"):#0.00}")
                            Else
                                'pokud není hodnota nastavena
                                'default
                                If uzelFromCerpadlo IsNot Nothing Then
                                    If uzelFromCerpadlo.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                        'půl metru od dna
                                        builder.Append($", {0.5 + CType(uzelFromCerpadlo.DataRow.Item("dno"), Double):#0.00}")
                                    Else
                                        builder.Append($", ")

                                    End If
                                Else
                                    builder.Append($", ")
                                End If

                            End If
                        Case "CONTROLTYPENO"
                            builder.Append($", 1")
                        ' Acceleration and deceleration times are always 60, the minimum on and
                        ' off times are 0 and DATASETID2 is empty. WETWELLSETPOINT has no case and
                        ' stays blank.
                        Case "ACCTIME", "DECTIME"
                            builder.Append($", 60")
                        Case "MINTIMEPUMPOFF", "MINTIMEPUMPON"
                            builder.Append($", 0")
                        Case "DATASETID2"
                            builder.Append($", ''")
                        Case Else
                            builder.Append($", ")
                    End Select

                Next

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDLineMousePumps", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Follows the same header-driven pattern over enabled k_preliv features, with WEIRID as the
    ''' first key.
    ''' </summary>
    Private Function GetUNDSectionMouseWeirs() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_WEIRS]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            Dim sHeader As String = "  WEIRHeader = 'WEIRID', 'LOCATION', 'FLOWTO', 'CRESTLEVEL', 'METHODNO', 'DATASETID', 'CRESTTYPENO', 'CRESTWIDTH', 'WEIRFLOWANGLE', 'WEIRCOEFFICIENT', 'CONTROLTYPENO', 'MAXSPEEDUP', 'MAXSPEEDDWN', 'MAXLEVEL', 'MINLEVEL'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            Dim colPreliv As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_preliv").SelectFeatures("ENABLED=True")
            If Not colPreliv Is Nothing AndAlso colPreliv.Count > 0 Then
                For i As Integer = 0 To colPreliv.Count - 1
                    builder.AppendLine(GetUNDLineMouseWeirs(colPreliv.Item(i), arrHeader))
                Next
            End If

            builder.AppendLine("EndSect  // MOUSE_WEIRS")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseWeirs", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetUNDLineMouseWeirs(ByVal k_preliv As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then
                Dim iSubTypePreliv As Integer = -1

                ' c_vypocet_typ selects the weir's method. A DBNull leaves -1, which is handled
                ' like any value other than 4.
                If k_preliv.DataRow.Item("c_vypocet_typ").GetType IsNot GetType(DBNull) Then
                    iSubTypePreliv = CType(k_preliv.DataRow.Item("c_vypocet_typ"), Integer)
                End If

                Dim uzelOdtoku As sellaTia.TypeLib.IFeature = Nothing

                ' The node at the weir's from-connection is fetched once and reused for the
                ' default crest level and for MAXLEVEL and MINLEVEL.
                If k_preliv.FromConnection IsNot Nothing AndAlso k_preliv.FromConnection.FeatureID.Length > 0 Then
                    uzelOdtoku = unEdExportMain.unEdService.Table("k_uzel").Feature(k_preliv.FromConnection.FeatureID)
                End If

                builder.Append("  WEIR = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "WEIRID"
                            builder.Append($"'{k_preliv.sellaTiaID}'")
                        Case "LOCATION"
                            If k_preliv.FromConnection IsNot Nothing AndAlso k_preliv.FromConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_preliv.FromConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "FLOWTO"
                            If k_preliv.ToConnection IsNot Nothing AndAlso k_preliv.ToConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_preliv.ToConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "CRESTLEVEL"
                            If k_preliv.DataRow.Item("uroven_hrany").GetType IsNot GetType(DBNull) Then
                                ' Crest level is uroven_hrany, or the from-node's dno plus 0.5
                                ' when uroven_hrany is missing; for example, dno 240.00 gives
                                ' 240.50. With no node, or a node with no dno, the field is empty.
                                builder.Append($", {k_preliv.DataRow.Item("uroven_hrany"):#0.00}")
                            Else
                                'pokud není hodnota nastavena
                                'default
                                If uzelOdtoku IsNot Nothing Then
                                    If uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                        '0.5m od dna
                                        builder.Append($", {0.5 + CType(uzelOdtoku.DataRow.Item("dno"), Double):#0.00}")
                                    Else
                                        builder.Append($", ")
                                    End If
                                Else
                                    builder.Append($", ")
                                End If
                            End If
                        Case "METHODNO"
                            ' Method type 4 writes METHODNO 1 and is the only case that also
                            ' writes a DATASETID from c_qh_nazev. Every other value writes 2 with
                            ' an empty DATASETID.
                            If iSubTypePreliv = 4 Then
                                builder.Append($", 1")
                            Else
                                builder.Append($", 2")
                            End If
                        Case "DATASETID"
                            '*Methodno = tabular
                            If iSubTypePreliv = 4 AndAlso k_preliv.DataRow.Item("c_qh_nazev").GetType IsNot GetType(DBNull) Then
                                builder.Append($", '{k_preliv.DataRow.Item("c_qh_nazev")}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "CRESTTYPENO"
                            builder.Append($", 1")
                        Case "CRESTWIDTH"
                            If k_preliv.DataRow.Item("sirka").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_preliv.DataRow.Item("sirka"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "WEIRFLOWANGLE"
                            '* DEFAULT
                            '* 0 = PRAVOUHLY,
                            '* 1 = LICHOBEZNIKOVY, 90 = STANDART
                            If k_preliv.SubType = 1 Then
                                builder.Append($", 0")
                            Else
                                builder.Append($", 90")
                            End If
                        Case "WEIRCOEFFICIENT"
                            ' The coefficient is written in the value's own invariant text form
                            ' with no rounding, unlike the levels, which use two decimals. A
                            ' DBNull writes 1.
                            If k_preliv.DataRow.Item("vypocet_hodnota").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_preliv.DataRow.Item("vypocet_hodnota")}")
                            Else
                                builder.Append($", 1")
                            End If
                        ' For weirs, CONTROLTYPENO, MAXSPEEDUP and MAXSPEEDDWN are always 1,
                        ' whereas orifices write CONTROLTYPENO 0.
                        Case "CONTROLTYPENO", "MAXSPEEDUP", "MAXSPEEDDWN"
                            builder.Append($", 1")
                        ' MAXLEVEL prefers the from-node's teren and otherwise uses dno plus 5;
                        ' for example, dno 240.00 with no teren gives 245.00. MINLEVEL is the
                        ' node's dno itself.
                        Case "MAXLEVEL"
                            If uzelOdtoku IsNot Nothing Then
                                If uzelOdtoku.DataRow.Item("teren").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", {uzelOdtoku.DataRow.Item("teren"):#0.00}")
                                ElseIf uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                    '5m od dna
                                    builder.Append($", {5 + CType(uzelOdtoku.DataRow.Item("dno"), Double):#0.00}")
                                Else
                                    builder.Append($", ")
                                End If
                            Else
                                builder.Append($", ")
                            End If
                        Case "MINLEVEL"
                            If uzelOdtoku IsNot Nothing Then
                                If uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", {uzelOdtoku.DataRow.Item("dno"):#0.00}")
                                Else
                                    builder.Append($", ")
                                End If
                            Else
                                builder.Append($", ")
                            End If
                        Case Else
                            builder.Append($", ")
                    End Select

                Next

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDLineMouseWeirs", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Follows the same header-driven pattern over enabled k_otvor features, with ORIFICEID as the
    ''' first key.
    ''' </summary>
    Private Function GetUNDSectionMouseOrifices() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_ORIFICES]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            Dim sHeader As String = "  ORIFICEHeader = 'ORIFICEID', 'FROMNODE', 'TONODE', 'TYPENO', 'CRSID', 'SCALINGTYPENO', 'DIAMETER', 'SCALEORWIDTH', 'HEIGHT', 'INVERTLEVEL', 'CONTROLTYPENO', 'MAXSPEEDUP', 'MAXSPEEDDWN', 'MAXLEVEL', 'MINLEVEL'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            Dim colOtvory As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_otvor").SelectFeatures("ENABLED=True")
            If Not colOtvory Is Nothing AndAlso colOtvory.Count > 0 Then
                For i As Integer = 0 To colOtvory.Count - 1
                    builder.AppendLine(GetUNDLineMouseOrifices(colOtvory.Item(i), arrHeader))
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_ORIFICES")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseOrifices", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetUNDLineMouseOrifices(ByVal k_otvor As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then
                Dim iSubTypeOtvor As Integer = -1

                ' c_profil_typ decides TYPENO, CRSID, DIAMETER and SCALEORWIDTH below. A DBNull
                ' leaves -1.
                If k_otvor.DataRow.Item("c_profil_typ").GetType IsNot GetType(DBNull) Then
                    iSubTypeOtvor = CType(k_otvor.DataRow.Item("c_profil_typ"), Integer)
                End If

                Dim uzelOdtoku As sellaTia.TypeLib.IFeature = Nothing

                If k_otvor.FromConnection IsNot Nothing AndAlso k_otvor.FromConnection.FeatureID.Length > 0 Then
                    uzelOdtoku = unEdExportMain.unEdService.Table("k_uzel").Feature(k_otvor.FromConnection.FeatureID)
                End If

                builder.Append("  ORIFICE = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "ORIFICEID"
                            builder.Append($"'{k_otvor.sellaTiaID}'")
                        Case "FROMNODE"
                            If k_otvor.FromConnection IsNot Nothing AndAlso k_otvor.FromConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_otvor.FromConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TONODE"
                            If k_otvor.ToConnection IsNot Nothing AndAlso k_otvor.ToConnection.FeatureID.Length > 0 Then
                                builder.Append($", '{k_otvor.ToConnection.FeatureID}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "TYPENO"
                            ' Type 0 gives 2 and type 1 gives 1. Type 4, and every other value
                            ' including -1, gives 3.
                            If iSubTypeOtvor = 0 Then
                                builder.Append($", 2")
                            ElseIf iSubTypeOtvor = 1 Then
                                builder.Append($", 1")
                            ElseIf iSubTypeOtvor = 4 Then
                                builder.Append($", 3")
                            Else
                                builder.Append($", 3")
                            End If
                        Case "CRSID"
                            ' Unlike links, which name a cross section for profile type 0,
                            ' orifices name one only for type 3.
                            If iSubTypeOtvor = 3 AndAlso k_otvor.DataRow.Item("c_profil_nazev").GetType IsNot GetType(DBNull) Then
                                builder.Append($", '{k_otvor.DataRow.Item("c_profil_nazev")}'")
                            Else
                                builder.Append($", ''")
                            End If
                        Case "SCALINGTYPENO"
                            builder.Append($", 1")
                        Case "DIAMETER"
                            ' DIAMETER is filled only for type 1, and SCALEORWIDTH only for type
                            ' 2. Other types leave the diameter empty and write a scale of 1,
                            ' while HEIGHT takes vyska for every type.
                            If iSubTypeOtvor = 1 AndAlso k_otvor.DataRow.Item("vyska").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_otvor.DataRow.Item("vyska"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "SCALEORWIDTH"
                            If iSubTypeOtvor = 2 AndAlso k_otvor.DataRow.Item("sirka").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_otvor.DataRow.Item("sirka"):#0.00}")
                            Else
                                builder.Append($", 1")
                            End If
                        Case "HEIGHT"
                            If k_otvor.DataRow.Item("vyska").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_otvor.DataRow.Item("vyska"):#0.00}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "INVERTLEVEL"
                            ' INVERTLEVEL uses the same rule as a weir's crest: uroven_hrany, or
                            ' else the from-node's dno plus 0.5. MAXLEVEL and MINLEVEL below
                            ' repeat the weir logic using that node.
                            If k_otvor.DataRow.Item("uroven_hrany").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {k_otvor.DataRow.Item("uroven_hrany"):#0.00}")
                            Else
                                'pokud není hodnota nastavena
                                'default
                                If uzelOdtoku IsNot Nothing Then
                                    If uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                        '0.5m od dna
                                        builder.Append($", {0.5 + CType(uzelOdtoku.DataRow.Item("dno"), Double):#0.00}")
                                    Else
                                        builder.Append($", ")
                                    End If
                                Else
                                    builder.Append($", ")
                                End If
                            End If
                        Case "CONTROLTYPENO"
                            builder.Append($", 0")
                        Case "MAXSPEEDUP", "MAXSPEEDDWN"
                            builder.Append($", 1")
                        Case "MAXLEVEL"
                            If uzelOdtoku IsNot Nothing Then
                                If uzelOdtoku.DataRow.Item("teren").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", {uzelOdtoku.DataRow.Item("teren"):#0.00}")
                                ElseIf uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                    '5m od dna
                                    builder.Append($", {5 + CType(uzelOdtoku.DataRow.Item("dno"), Double):#0.00}")
                                Else
                                    builder.Append($", ")
                                End If
                            Else
                                builder.Append($", ")
                            End If
                        Case "MINLEVEL"
                            If uzelOdtoku IsNot Nothing Then
                                If uzelOdtoku.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                                    builder.Append($", {uzelOdtoku.DataRow.Item("dno"):#0.00}")
                                Else
                                    builder.Append($", ")
                                End If
                            Else
                                builder.Append($", ")
                            End If
                        Case Else
                            builder.Append($", ")
                    End Select
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDLineMouseOrifices", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Cross sections come from the c_profil_nazev data table, not from a feature list. Each
    ''' enabled row can become one nested [Cross_Section] block, and rows that fail the checks in
    ''' GetUNDBlockMouseCrossSection add nothing.
    ''' </summary>
    Private Function GetUNDSectionMouseCrossSections() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_CROSS_SECTIONS]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            ' DataTable.Select returns an empty array, not Nothing, when no row matches, so the
            ' Length check is enough here.
            Dim rowsProfily() As DataRow = unEdExportMain.unEdService.Table("c_profil_nazev").DataTable.Select("ENABLED=True")
            If rowsProfily.Length > 0 Then
                For i As Integer = 0 To rowsProfily.Length - 1
                    builder.Append(GetUNDBlockMouseCrossSection(rowsProfily(i)))
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_CROSS_SECTIONS")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseCrossSections", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetUNDBlockMouseCrossSection(ByVal data_to_insert As DataRow) As String
        Dim builder As New Text.StringBuilder

        Try

            ' A row needs both a name and a shape blob. Without either, the row yields an empty
            ' string and no block is written for that name.
            If data_to_insert.Item("nazev").GetType IsNot GetType(DBNull) AndAlso data_to_insert.Item("SHAPE").GetType IsNot GetType(DBNull) Then
                Dim byteWkb() As Byte = CType(data_to_insert.Item("SHAPE"), Byte())
                Dim pointyX() As Double = Nothing
                Dim pointyY() As Double = Nothing
                ' The decoder fills the two coordinate arrays and returns a geometry type code.
                ' Only type 2 with at least two points, or type 3 with at least three points, is
                ' written, so a one-point type 2 shape or a two-point type 3 shape is dropped.
                Dim intWkbType As Integer = unEdExportMikeUrban.GetWKBObjectFromByteArray(pointyX, pointyY, byteWkb)
                If (intWkbType = 2 AndAlso pointyX.Length > 1) OrElse (intWkbType = 3 AndAlso pointyX.Length > 2) Then
                    builder.AppendLine("  [Cross_Section]")
                    ' nazev is written as CRSID, the key that link and orifice rows reference
                    ' through their c_profil_nazev value.
                    builder.AppendLine($"    CRSID = '{data_to_insert.Item("nazev")}'")
                    'MODE 1 - XY (WR21)
                    'MODE 3 - YX (HEC-RAS)
                    If intWkbType = 2 Then
                        builder.AppendLine("    TypeNo = 1")
                    ElseIf intWkbType = 3 Then
                        builder.AppendLine("    TypeNo = 3")
                    End If
                    ' When popis is DBNull, the description falls back to the name.
                    If data_to_insert.Item("popis").GetType IsNot GetType(DBNull) Then
                        builder.AppendLine($"    Description = '{data_to_insert.Item("popis")}'")
                    Else
                        builder.AppendLine($"    Description = '{data_to_insert.Item("nazev")}'")
                    End If
                    ' Type 2 rows write the Y array before the X array, and type 3 rows write X
                    ' before Y, each to three decimals, in step with the TypeNo chosen above.
                    For i As Integer = 0 To pointyX.Length - 1
                        If intWkbType = 2 Then
                            builder.AppendLine($"    Data = {pointyY(i):#0.000}, {pointyX(i):#0.000}")
                        ElseIf intWkbType = 3 Then
                            builder.AppendLine($"    Data = {pointyX(i):#0.000}, {pointyY(i):#0.000}")
                        End If
                    Next
                    builder.AppendLine("  EndSect  // Cross_Section")
                    builder.AppendLine()
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDBlockMouseCrossSection", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Builds MOUSE_TABULAR_DATA from enabled c_data rows and sends each row to the block writer
    ''' chosen by its typ.
    ''' </summary>
    Private Function GetUNDSectionMouseTabularData() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("[MOUSE_TABULAR_DATA]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            Dim rowsTabularData() As DataRow = unEdExportMain.unEdService.Table("c_data").DataTable.Select("ENABLED=True")
            If rowsTabularData.Length > 0 Then
                Dim iType As Integer = 0
                For i As Integer = 0 To rowsTabularData.Length - 1
                    ' Rows missing nazev or typ are skipped. A typ other than the two prTable
                    ' members compared below produces no block, so only basin geometries and the
                    ' pump or weir relations reach the file.
                    If rowsTabularData(i).Item("nazev").GetType IsNot GetType(DBNull) AndAlso rowsTabularData(i).Item("typ").GetType IsNot GetType(DBNull) Then
                        iType = CType(rowsTabularData(i).Item("typ"), Integer)
                        If iType = Datovy_model.prTable.profil Then
                            'PLOCHY VE VZTAHU K HLOUBCE H 
                            builder.Append(GetUNDBlockMouseTabularDataBasinGeometry(rowsTabularData(i)))
                        ElseIf iType = Datovy_model.prTable.komparsni_data Then
                            'VZTAH MEZI Q A H, VYHÁŇĚCÍ PROFIL ČERPADLA, OBJEMEM A H, VYHÁŇEČCÍ PROFIL LAVORU
                            builder.Append(GetUNDBlockMouseTabularDataQHRelation(rowsTabularData(i)))
                        End If
                    End If
                Next
            End If
            builder.AppendLine("EndSect  // MOUSE_TABULAR_DATA")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDSectionMouseTabularData", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Writes one TypeNo 31 data set whose rows hold a level, a first area and a second area. When
    ''' both the h1 and h2 blobs exist, the curves are decoded from them. Otherwise a two-row set is
    ''' built from the k_uzel feature returned for the data set's nazev.
    ''' </summary>
    Private Function GetUNDBlockMouseTabularDataBasinGeometry(ByVal data_to_insert As DataRow) As String
        'Example:
        '[DataSet]
        'DataSetID = 'B3'
        'TypeNo = 31
        'Data = -3.200, 1000000000.000, 1000000000.000
        'Data = -2.200, 1000000000.000, 1000000000.000
        '....
        'EndSect  // DataSet
        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("  [DataSet]")
            builder.AppendLine($"    DataSetID = '{data_to_insert.Item("nazev")}'")
            builder.AppendLine("    TypeNo = 31")
            Dim dWaterLevels() As Double = Nothing
            Dim dAreas1() As Double = Nothing
            Dim dAreas2() As Double = Nothing
            If data_to_insert.Item("h1").GetType IsNot GetType(DBNull) AndAlso data_to_insert.Item("h2").GetType IsNot GetType(DBNull) Then
                Dim byteWkb() As Byte = CType(data_to_insert.Item("h1"), Byte())
                ' The level array filled by the h1 call is passed again to the h2 call, so the
                ' levels written are whatever the second call leaves in it. The write loop indexes
                ' all three arrays by the level count, so each area array must hold at least that
                ' many points.
                Call unEdExportMikeUrban.GetWKBObjectFromByteArray(dAreas1, dWaterLevels, byteWkb)
                byteWkb = CType(data_to_insert.Item("h2"), Byte())
                Call unEdExportMikeUrban.GetWKBObjectFromByteArray(dAreas2, dWaterLevels, byteWkb)
            Else
                'Specify height
                'MOUSE  HGF - WET CROSS-SECTION AREA VS. WATER LEVEL RELATIONS
                'For multiple nodes - When the BASIN GEOMETRY must be specified 
                'as a specified height above a local bottom level it is obvious 
                'that the maximum height of the basin geometry parameters should 
                'be adjusted to - Max WaterLevel - Local bottom level.
                ReDim dWaterLevels(1)
                ' The defaults are levels of 0 and 2 and sizes of 2 and 2. They apply when the
                ' node is not found or a column is DBNull. dno and teren are rounded to three
                ' decimals, and sirka and delka are held as Single, which keeps about seven
                ' significant digits.
                dWaterLevels(0) = 0.0#
                dWaterLevels(1) = 2.0#
                Dim zT_Bottom As Single = 2
                Dim zT_TerrainLevel As Single = 2
                Dim rUzel As sellaTia.TypeLib.IFeature = unEdExportMain.unEdService.Table("k_uzel").Feature(data_to_insert.Item("nazev").ToString)
                If rUzel IsNot Nothing Then
                    If rUzel.DataRow.Item("dno").GetType IsNot GetType(DBNull) Then
                        dWaterLevels(0) = Math.Round(CType(rUzel.DataRow.Item("dno"), Double), 3)
                    End If
                    If rUzel.DataRow.Item("teren").GetType IsNot GetType(DBNull) Then
                        dWaterLevels(1) = Math.Round(CType(rUzel.DataRow.Item("teren"), Double), 3)
                    End If
                    If rUzel.DataRow.Item("sirka").GetType IsNot GetType(DBNull) Then
                        zT_Bottom = Convert.ToSingle(rUzel.DataRow.Item("sirka"))
                    End If
                    If rUzel.DataRow.Item("delka").GetType IsNot GetType(DBNull) Then
                        zT_TerrainLevel = Convert.ToSingle(rUzel.DataRow.Item("delka"))
                    End If
                End If
                ReDim dAreas1(1)
                dAreas1(0) = 0.0#
                ' The first area grows from 0 at the bottom level to sirka times the depth, while
                ' the second area is sirka times delka at both levels. For example, dno 240, teren
                ' 243, sirka 2 and delka 3 give Data = 240.00, 0.000, 6.000 and Data = 243.00,
                ' 6.000, 6.000.
                dAreas1(1) = zT_Bottom * (dWaterLevels(1) - dWaterLevels(0))
                ReDim dAreas2(1)
                dAreas2(0) = zT_Bottom * zT_TerrainLevel
                dAreas2(1) = zT_Bottom * zT_TerrainLevel
            End If
            For i As Integer = 0 To dWaterLevels.Length - 1
                builder.AppendLine($"    Data = {dWaterLevels(i):#0.00}, {dAreas1(i):#0.000}, {dAreas2(i):#0.000}")
            Next
            builder.AppendLine("  EndSect  // DataSet")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDBlockMouseTabularDataBasinGeometry", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Writes a data set only when an enabled pump or weir names this c_data row in its c_qh_nazev.
    ''' TypeNo is 2 for a pump match and 6 for a weir match, and a row that neither references
    ''' yields an empty string.
    ''' </summary>
    Private Function GetUNDBlockMouseTabularDataQHRelation(ByVal data_to_insert As DataRow) As String
        'Example pokud je to vyhážecí profil laguny:
        '[dataset]
        '  DataSetID = '1'
        '  TypeNo = 6
        '  Data = 1.75, 0.12
        '  Data = 3.98, 1.00
        '  Data = 4.61, 2.15
        '  Data = 5.81, 3.36
        '  Data = 6.82, 4.30
        'EndSect  // DataSet
        Dim builder As New Text.StringBuilder

        Try
            Dim iType As Integer = 0

            ' Single quotes in the name are doubled so the filter literal stays well formed; a
            ' name A'1 becomes 'A''1'. Pumps are checked first, so a name used by both a pump and
            ' a weir is written as a pump relation and the weir query is not run.
            Dim rPumps As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_cerpadlo").SelectFeatures($"ENABLED=True and c_qh_nazev='{data_to_insert.Item("nazev").ToString.Replace("'", "''")}'")
            If rPumps IsNot Nothing AndAlso rPumps.Count > 0 Then iType = 2

            If iType = 0 Then
                ' Weirs are matched on their c_qh_nazev column here, the same column from which
                ' GetUNDLineMouseWeirs takes a weir's DATASETID. Renaming it affects both sides.
                Dim rOverflow As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("k_preliv").SelectFeatures($"ENABLED=True and c_qh_nazev='{data_to_insert.Item("nazev").ToString.Replace("'", "''")}'")
                If rOverflow IsNot Nothing AndAlso rOverflow.Count > 0 Then iType = 6
            End If

            If iType > 0 Then
                builder.AppendLine("  [dataset]")
                builder.AppendLine($"    DataSetID = '{data_to_insert.Item("nazev")}'")
                builder.AppendLine($"    TypeNo = {iType}")
                Dim dRows() As Double = Nothing
                Dim dValues() As Double = Nothing
                If data_to_insert.Item("h1").GetType IsNot GetType(DBNull) Then
                    Dim byteWkb() As Byte = CType(data_to_insert.Item("h1"), Byte())
                    ' The decoder's second array becomes the first Data column, written with two
                    ' decimals, and its first array becomes the second column, written with three.
                    ' Without h1, a two-point default is written, running from 0.00, 0.000 to
                    ' 5.00, 1.000.
                    Call unEdExportMikeUrban.GetWKBObjectFromByteArray(dValues, dRows, byteWkb)
                Else
                    ReDim dRows(1)
                    dRows(0) = 0.0#
                    dRows(1) = 5.0#
                    ReDim dValues(1)
                    dValues(0) = 0.0#
                    dValues(1) = 1.0#
                End If
                For i As Integer = 0 To dRows.Length - 1
                    builder.AppendLine($"    Data = {dRows(i):#0.00}, {dValues(i):#0.000}")
                Next
                builder.AppendLine("  EndSect  // DataSet")
                builder.AppendLine()
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetUNDBlockMouseTabularDataQHRelation", ex, "")
        End Try
        Return builder.ToString

    End Function

    'HGF Soubor
    Public Sub SaveHGFFile(ByVal strFileName As String)
        ' A comma parts the values, so the numbers are written under the invariant culture (1.5)
        ' and the caller's culture is set back after.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try

            Dim strData As New Text.StringBuilder

            ' The HGF file consists of the catchment table, then one default parameter set each
            ' for RDII and for runoff models A, B and C, then the calibration settings. Only the
            ' catchment section reads project data; the rest is constant text.
            strData.Append(GetHGFSectionMouseCatchments)
            strData.Append(GetHGFSectionsMouseRDII)
            strData.AppendLine("// Runoff Model A Time Area Curves")
            strData.AppendLine()
            strData.Append(GetHGFSectionsMouseModelA)
            strData.Append(GetHGFSectionsMouseModelB)
            strData.Append(GetHGFSectionsMouseModelC)
            strData.Append(GetHGFSectionsMouseCalibrationSpecification)
            strData.AppendLine()
            'Zápis do souboru
            Using swData As New IO.StreamWriter(strFileName)
                swData.Write(strData.ToString)
                swData.Close()
            End Using

        Catch ex As Exception
            ' As in SaveUNDFile, the error is logged and swallowed, and the culture is restored
            ' afterwards either way.
            GlobalWriteError("unEdExportMOUSE:SaveHGFFile", ex, "")
        End Try
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub
    Private Function GetHGFSectionMouseCatchments() As String

        Dim builder As New Text.StringBuilder

        Try

            builder.AppendLine("// Runoff Catchment Description")
            builder.AppendLine("[MOUSE_Catchments]")
            builder.AppendLine("  SYNTAX_VERSION = 3")
            builder.AppendLine("  UNIT_TYPE = 1")
            ' The header is parsed into keys exactly as in the UND sections. Here LOCATION is the
            ' first key, so it is the one value written without a leading comma and must stay
            ' first.
            Dim sHeader As String = "  LineHeader = 'LOCATION', 'CATCHMENTID', 'TYPENO', 'INHAB', 'CAREA', 'AFLOW', 'X', 'Y', 'EVAPOR', 'RDII', 'RDII_SET', 'RDII_AREA', 'RDII_SNOW', 'A_SET', 'A_IAREA', 'A_LOCAL', 'A_CTIME', 'A_RFACTOR', 'A_ILOSS', 'A_TAC', 'B_SET', 'B_LENGTH', 'B_SLOPE', 'B_A_ISTEEP', 'B_A_IFLAT', 'B_A_PSMALL', 'B_A_PMEDIUM', 'B_A_PLARGE', 'B_LOCAL', 'B_M_ISTEEP', 'B_M_IFLAT', 'B_M_PSMALL', 'B_M_PMEDIUM', 'B_M_PLARGE', 'C_SET', 'C_LOCAL', 'C_LENGTH', 'C_SLOPE', 'C_RFACTOR', 'C_ILOSS', 'C_LAGTIME', 'C_CTIME', 'C1_EAREA', 'C2_IAREA', 'A_USE_TACOEF', 'A_TACOEF', 'U_AREA_ADJUSTMENT_FACTOR', 'U_HYDROGRAPH_METHODNO', 'U_DATABASEID', 'U_TIMESERIESID', 'U_LOSS_MODELNO', 'U_INITIAL_LOSS', 'U_CONSTANT_LOSS', 'U_RUNOFFCOEFFICIENT', 'U_CURVENO_LOSS_MODEL', 'U_AMC', 'U_LAG_TIME_METHODNO', 'U_LAGTIME', 'U_HYDRAULIC_LENGTH', 'U_SLOPE', 'U_CURVENO_LAG_TIME', 'U_INITIAL_ABSTRACTION_DEPTH', 'U_SUHCP', 'U_SUHL', 'U_SUHLC', 'U_SUHCT', 'U_SUHSLOPE', 'U_SUHBASFAC', 'U_SUHSTREAMSLOPE'"
            builder.AppendLine(sHeader)
            sHeader = sHeader.Replace("'", String.Empty)
            sHeader = sHeader.Replace(" ", String.Empty)
            sHeader = sHeader.Substring(sHeader.IndexOf("=") + 1)
            Dim arrHeader() As String = sHeader.Split(","c)
            Dim colPovodi As List(Of sellaTia.TypeLib.IFeature) = unEdExportMain.unEdService.Table("povodi").SelectFeatures("ENABLED=True")
            If colPovodi.Count > 0 Then
                For i As Integer = 0 To colPovodi.Count - 1
                    builder.AppendLine(GetHGFLineMouseCatchments(colPovodi.Item(i), arrHeader))
                Next

            End If

            builder.AppendLine("EndSect  // MOUSE_Catchments")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionMouseCatchments", ex, "")
        End Try
        Return builder.ToString

    End Function
    ''' <summary>
    ''' Builds one catchment Line using the same key-walking scheme as the UND line builders. Only
    ''' LOCATION, CATCHMENTID, INHAB, CAREA, X, Y and A_IAREA depend on the feature; every other key
    ''' gets a constant or a blank.
    ''' </summary>
    Private Function GetHGFLineMouseCatchments(ByVal povodi As sellaTia.TypeLib.IFeature, ByVal arrHeader() As String) As String

        Dim builder As New Text.StringBuilder

        Try

            If arrHeader.Length > 0 Then

                ' The centroid is computed once from the polygon's vertices and reused for both X
                ' and Y.
                Dim ptStred As sellaTia.TypeLib.unEdPoint = unEdExportMain.CentroidOfPolygon(povodi.GraphicObject.Vertexes)

                builder.Append("  Line = ")
                For i As Integer = 0 To arrHeader.Length - 1
                    Select Case arrHeader(i).ToUpper
                        Case "LOCATION"
                            ' LOCATION is the FeatureID at the catchment's to-connection. A
                            ' missing connection writes an empty quoted value.
                            If povodi.ToConnection IsNot Nothing AndAlso povodi.ToConnection.FeatureID.Length > 0 Then
                                builder.Append($"'{povodi.ToConnection.FeatureID}'")
                            Else
                                builder.Append($"''")
                            End If
                        Case "CATCHMENTID"
                            builder.Append($", '{povodi.sellaTiaID}'")
                        Case "TYPENO"
                            'Vždycky 1
                            builder.Append($", 1")
                        Case "INHAB"
                            If povodi.DataRow.Item("obyvatel").GetType IsNot GetType(DBNull) Then
                                ' obyvatel is written without a format string, so it appears in
                                ' the stored value's own invariant text form.
                                builder.Append($", {povodi.DataRow.Item("obyvatel")}")
                            Else
                                builder.Append($", ")
                            End If
                        Case "CAREA"
                            Dim dPlocha As Double = 0
                            ' plocha is used as stored. When it is DBNull, the polygon area is
                            ' computed, its absolute value is taken so vertex order cannot flip
                            ' the sign, and it is divided by 10000; for example, 25000 gives
                            ' 2.50000. Five decimals are kept.
                            If povodi.DataRow.Item("plocha").GetType IsNot GetType(DBNull) Then
                                dPlocha = CType(povodi.DataRow.Item("plocha"), Double)
                            Else
                                'pokud neni
                                dPlocha = sellaTia.Export.unEdExportMain.AreaOfPolygon(povodi.GraphicObject.Vertexes)
                                'm2 to ha
                                dPlocha = Math.Abs(dPlocha) / 10000
                            End If
                            builder.Append($", {dPlocha:#0.00000}")
                        Case "AFLOW"
                            builder.Append($", 0")
                        Case "X"
                            builder.Append($", {ptStred.X:#0.00}")
                        Case "Y"
                            builder.Append($", {ptStred.Y:#0.00}")
                        Case "EVAPOR", "RDII"
                            builder.Append($", false")
                        Case "RDII_SET"
                            builder.Append($", ''")
                        Case "RDII_AREA", "RDII_SNOW"
                            builder.Append($", ")
                        Case "A_SET"
                            ' A_SET names '-DEFAULT-', the only set written in the Model_A section
                            ' by GetHGFSectionsMouseModelA. Changing one name without the other
                            ' leaves catchments pointing to a set the file does not contain.
                            builder.Append($", '-DEFAULT-'")
                        ' A_IAREA is kf multiplied by 100, so kf 0.35 writes 35.00. A DBNull kf
                        ' writes 0.
                        Case "A_IAREA"
                            'plocha nepropustne plochy (%)
                            If povodi.DataRow.Item("kf").GetType IsNot GetType(DBNull) Then
                                builder.Append($", {100 * CType(povodi.DataRow.Item("kf"), Double):#0.00}")
                            Else
                                builder.Append($", 0")
                            End If
                        Case "A_LOCAL"
                            builder.Append($", false")
                        Case "A_CTIME", "A_RFACTOR", "A_ILOSS", "A_TAC"
                            builder.Append($", ")
                        Case "B_SET"
                            builder.Append($", ''")
                        Case "B_LENGTH", "B_SLOPE", "B_A_ISTEEP", "B_A_IFLAT", "B_A_PSMALL", "B_A_PMEDIUM", "B_A_PLARGE"
                            builder.Append($", ")
                        Case "B_LOCAL"
                            builder.Append($", false")
                        Case "B_M_ISTEEP", "B_M_IFLAT", "B_M_PSMALL", "B_M_PMEDIUM", "B_M_PLARGE"
                            builder.Append($", ")
                        Case "C_SET"
                            builder.Append($", ''")
                        Case "C_LOCAL"
                            builder.Append($", false")
                        Case "C_LENGTH", "C_SLOPE", "C_RFACTOR", "C_ILOSS", "C_LAGTIME", "C_CTIME", "C1_EAREA", "C2_IAREA"
                            builder.Append($", ")
                        Case "A_USE_TACOEF"
                            builder.Append($", 0")
                        Case "A_TACOEF"
                            builder.Append($", ")
                        ' The U_ columns are fixed constants, the same for every catchment, and
                        ' read nothing from the feature.
                        Case "U_AREA_ADJUSTMENT_FACTOR", "U_HYDROGRAPH_METHODNO"
                            builder.Append($", 1")
                        Case "U_DATABASEID", "U_TIMESERIESID"
                            builder.Append($", ''")
                        Case "U_LOSS_MODELNO"
                            builder.Append($", 1")
                        Case "U_INITIAL_LOSS", "U_CONSTANT_LOSS"
                            builder.Append($", 0")
                        Case "U_RUNOFFCOEFFICIENT"
                            builder.Append($", 0.75")
                        Case "U_CURVENO_LOSS_MODEL"
                            builder.Append($", 75")
                        Case "U_AMC"
                            builder.Append($", 2")
                        Case "U_LAG_TIME_METHODNO"
                            builder.Append($", 1")
                        Case "U_LAGTIME"
                            builder.Append($", 2")
                        Case "U_HYDRAULIC_LENGTH"
                            builder.Append($", 1000")
                        Case "U_SLOPE"
                            builder.Append($", 5")
                        Case "U_CURVENO_LAG_TIME"
                            builder.Append($", 75")
                        Case "U_INITIAL_ABSTRACTION_DEPTH"
                            builder.Append($", ")
                        Case "U_SUHCP"
                            builder.Append($", 0.85")
                        Case "U_SUHL"
                            builder.Append($", 100")
                        Case "U_SUHLC"
                            builder.Append($", 50")
                        Case "U_SUHCT"
                            builder.Append($", 2.5")
                        Case "U_SUHSLOPE", "U_SUHBASFAC", "U_SUHSTREAMSLOPE"
                            builder.Append($", 1")
                        Case Else
                            builder.Append($", ")
                    End Select
                Next

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFLineMouseCatchments", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetHGFSectionsMouseRDII() As String

        Dim builder As New Text.StringBuilder

        Try
            ' These 23 values line up position by position with the 23 names in the LineHeader
            ' below, starting with the set name '-DEFAULT-'. Adding a name to one list without the
            ' other shifts every later value.
            Dim arrDataLine() As String = New String() {"'-DEFAULT-'", "true", "false", "3", "10", "100", "0.3", "20", "500", "2000", "0", "0", "0", "0", "0", "10", "0", "0", "1", "0.1", "0", "10", "0"}

            builder.AppendLine("// Runoff Rdii Parameters")
            builder.AppendLine("[MOUSE_RDII]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'SETNAME', 'EVAP', 'SNOWMELT', 'SNOWMELT_C', 'UMAX', 'LMAX', 'CQOF', 'CK', 'CKIF', 'CKBF', 'TOF', 'TIF', 'TG', 'I_U', 'I_L', 'I_GWL', 'I_OF', 'I_IF', 'GW_CAREA', 'GW_SY', 'GW_LMIN', 'GW_LBF0', 'GW_LFL1'")
            ' String.Join places ', ' between the literal strings, which are written exactly as
            ' given and so do not depend on the thread culture.
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // MOUSE_RDII")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionsMouseRDII", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetHGFSectionsMouseModelA() As String

        Dim builder As New Text.StringBuilder

        Try
            ' There are seven values for the seven Model_A names. The final empty string leaves
            ' TACOEF blank, so the line ends with ', '.
            Dim arrDataLine() As String = New String() {"'-DEFAULT-'", "0.9", "0.0006", "1", "30", "0", ""}

            builder.AppendLine("// Runoff Model A data sets")
            builder.AppendLine("[Model_A]")
            builder.AppendLine("  SYNTAX_VERSION = 2")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'SETNAME', 'RED', 'ILOSS', 'TAC', 'CONCENTR', 'USE_TACOEF', 'TACOEF'")
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // Model_A")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionsMouseModelA", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetHGFSectionsMouseModelB() As String

        Dim builder As New Text.StringBuilder

        Try
            ' There are 27 values matching the 27 Model_B names in order. Exponent forms such as
            ' 1e-005 are written exactly as these literals spell them.
            Dim arrDataLine() As String = New String() {"'-DEFAULT-'", "0.0002", "0.0005", "0.0005", "0.0001", "0.002", "0.002", "0.005", "0.008", "0.01", "0.003", "0.004", "0.006", "0.0001", "1e-005", "5e-005", "0.0015", "0.0015", "0.0015", "5e-006", "1e-005", "5e-005", "50", "40", "30", "20", "10"}

            builder.AppendLine("// Runoff Model B data sets")
            builder.AppendLine("[Model_B]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'SETNAME', 'WET_ROOF', 'WET_FLAT', 'WET_SMALL', 'WET_MEDIUM', 'WET_LARGE', 'STOR_FLAT', 'STOR_SMALL', 'STOR_MEDIUM', 'STOR_LARGE', 'ISTART_SMALL', 'ISTART_MEDIUM', 'ISTART_LARGE', 'IEND_SMALL', 'IEND_MEDIUM', 'IEND_LARGE', 'IEXP_SMALL', 'IEXP_MEDIUM', 'IEXP_LARGE', 'IHE_SMALL', 'IHE_MEDIUM', 'IHE_LARGE', 'MAN_ROOF', 'MAN_FLAT', 'MAN_SMALL', 'MAN_MEDIUM', 'MAN_LARGE'")
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // Model_B")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionsMouseModelB", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetHGFSectionsMouseModelC() As String

        Dim builder As New Text.StringBuilder

        Try
            ' There are ten values for the ten Model_C names, under the same '-DEFAULT-' set name.
            Dim arrDataLine() As String = New String() {"'-DEFAULT-'", "0.9", "0.0005", "5", "0.2", "false", "2", "0.5", "3", "0.1"}

            builder.AppendLine("// Runoff Model C data sets")
            builder.AppendLine("[Model_C]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'SETNAME', 'RFACTOR', 'ILOSS', 'LAGTIME', 'CTIME', 'INFILTR', 'MAX_CAP', 'MIN_CAP', 'WET_COND', 'DRY_COND'")
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // Model_C")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionsMouseModelC", ex, "")
        End Try
        Return builder.ToString

    End Function
    Private Function GetHGFSectionsMouseCalibrationSpecification() As String

        Dim builder As New Text.StringBuilder

        Try
            ' arrDataLine is reassigned for each parameter row. Every row holds a name, a fit
            ' flag, an initial value and lower and upper bounds, and every fit flag is false.
            Dim arrDataLine() As String = Nothing

            ' CALIBRATION_SPECIFICATION wraps all the sections below and is closed only at the
            ' end, so the nested EndSect lines must stay in this order.
            builder.AppendLine("[CALIBRATION_SPECIFICATION]")
            builder.AppendLine()
            builder.AppendLine("[GLOBAL_PARAMETERS]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  CALIBRATION_METHOD = 0")
            builder.AppendLine("  WRITECONVERGENCEFILE = False")
            builder.AppendLine("  MAXNOMODELEVALUATIONS = 5000")
            builder.AppendLine("  NOCOMPLEXES = 6")
            builder.AppendLine("  NOPOINTSCOMPLEX = 0")
            builder.AppendLine("  NOPOINTSSUBCOMPLEX = 0")
            builder.AppendLine("  NOEVOLUTIONSTEPS = 0")
            builder.AppendLine("  STOPNOLOOPS = 20")
            builder.AppendLine("  MINCHANGE = 0.001")
            builder.AppendLine("  DELTA = 1E-20")
            builder.AppendLine("  PEPS = 0.00001")
            builder.AppendLine("  NORMALIZEOBJ = True")
            builder.AppendLine("  EVALWATERBALANCE = True")
            builder.AppendLine("  EVALRMSE = True")
            builder.AppendLine("  EVALPEAK = False")
            builder.AppendLine("  EVALPEAK_VALUE = 0")
            builder.AppendLine("  EVALLOW = False")
            builder.AppendLine("  EVALLOW_VALUE = 0")
            builder.AppendLine("  EVALPEAK_WB = False")
            builder.AppendLine("  EVALPEAK_WB_VALUE = 0")
            builder.AppendLine("EndSect  // GLOBAL_PARAMETERS")
            builder.AppendLine()
            builder.AppendLine("[MODEL_A]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'MPARAMETER', 'FIT', 'INITIAL_VALUE', 'LOWER_BOUND', 'UPPER_BOUND'")
            arrDataLine = New String() {"'ReductionFactor'", "false", "0.5", "0.1", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'InitialLoss'", "false", "0.006", "0", "0.06"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'ConcentrationTime'", "false", "10", "1", "60"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'TimeArea_curve'", "false", "1", "1", "3"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'TimeArea_formula'", "false", "1", "0.5", "2"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // MODEL_A")
            builder.AppendLine()
            builder.AppendLine("[MODEL_B]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'MPARAMETER', 'FIT', 'INITIAL_VALUE', 'LOWER_BOUND', 'UPPER_BOUND'")
            arrDataLine = New String() {"'AreaFactor'", "false", "1", "0.1", "2"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Slope'", "false", "20", "10", "300"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Length'", "false", "100", "1", "10000"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Wetting'", "false", "5e-005", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Storage_IF'", "false", "0.001", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Storage_PS'", "false", "0.001", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Storage_PM'", "false", "0.001", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Storage_PL'", "false", "0.001", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Start_infil'", "false", "8e-007", "0", "0.0001"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'End_infil'", "false", "8e-007", "0", "0.0001"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'DecayWet'", "false", "0.0015", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'DecayDry'", "false", "3e-005", "0", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Manning_IS'", "false", "50", "1", "150"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Manning_IF'", "false", "50", "1", "150"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Manning_PS'", "false", "50", "1", "150"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Manning_PM'", "false", "50", "1", "150"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'Manning_PL'", "false", "50", "1", "150"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // MODEL_B")
            builder.AppendLine()
            builder.AppendLine("[MODEL_C1_C2]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'MPARAMETER', 'FIT', 'INITIAL_VALUE', 'LOWER_BOUND', 'UPPER_BOUND'")
            arrDataLine = New String() {"'EffectiveArea'", "false", "90", "0.01", "100"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'InitialLoss'", "false", "0.0005", "0", "0.001"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'TimeConstant'", "false", "0.2", "0.05", "0.9"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'MaxInfilCap'", "false", "2", "0", "10"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'MinInfilCap'", "false", "0.5", "0", "2"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'DecayCoeWet'", "false", "3", "0.5", "5"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'DecayCoeDry'", "false", "0.1", "0", "2"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'ReductionFactor'", "false", "0.5", "0.0001", "1"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            arrDataLine = New String() {"'LagTime'", "false", "5", "1", "450"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // MODEL_C1_C2")
            builder.AppendLine()
            builder.AppendLine("[MEASUREMENTS]")
            builder.AppendLine("  SYNTAX_VERSION = 1")
            builder.AppendLine("  UNIT_TYPE = 1")
            builder.AppendLine("  LineHeader = 'BOUNDCONNECTION', 'INLOCATION_TYPENO', 'INLOCATION', 'FLOW_X', 'FLOW_Y', 'EXLOCATION_TYPENO', 'EXLOCATION', 'PROCESS_METHODNO', 'MINRAINDIST', 'SAVEMETHODNO', 'DWFELIMMETHODNO', 'MAXDWFLEVEL', 'MAXDWFPERIOD', 'DELAYMETHODNO', 'DELAY_VELOCITY'")
            ' vbNullString joins as empty text, so FLOW_X and FLOW_Y are left blank between their
            ' commas. The 15 entries match the 15 names in the header.
            arrDataLine = New String() {"''", "1", "''", vbNullString, vbNullString, "1", "''", "1", "120", "false", "1", "120", "120", "1", "0.5"}
            builder.AppendLine($"  Line = {String.Join(", ", arrDataLine)}")
            builder.AppendLine("EndSect  // MEASUREMENTS")
            builder.AppendLine()
            builder.AppendLine("EndSect  // CALIBRATION_SPECIFICATION")
            builder.AppendLine()

        Catch ex As Exception
            GlobalWriteError("unEdExportMOUSE:GetHGFSectionsMouseCalibrationSpecification", ex, "")
        End Try
        Return builder.ToString

    End Function

End Module
