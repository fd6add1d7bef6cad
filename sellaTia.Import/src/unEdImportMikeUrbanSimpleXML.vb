' Reads an XML export whose root element is MU and whose Group children each carry one source
' table as R rows under a Rows element, and turns them into the editor's parameter,
' structure-data, material, profile and network feature tables. The entry routine walks the groups
' in document order and hands each one, chosen by its Name attribute, to a loader. Header groups
' build dictionaries that the matching detail groups or the final catchment pass consume, so a
' header must come before its detail group. Line features are linked to nodes as they load and
' again after all groups, and every table is then assigned back to unEdService. Most routines
' catch and log their own exceptions, so a bad value ends only the rest of that group.
Imports sellaTia.TypeLib
Imports System.Xml

Module unEdImportMikeUrbanSimpleXML

    ''' <summary>
    ''' When the file does not exist the routine returns without a message and without touching any
    ''' table. The whole body sits in one Try, so malformed XML, or an exception from a routine
    ''' without its own handler, lands in the single handler below. That skips every later group and
    ''' the write-back of the tables.
    ''' </summary>
    Sub OpenMikeUrbanSimpleXMLFile(ByVal strFileName As String)
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then

                Dim xmlDoc As XmlDocument = New XmlDocument()
                ' XmlDocument.Load parses the whole file into memory before any table is touched,
                ' so a parse error stops the import before the first group is read.
                xmlDoc.Load(strFileName)
                Dim xRoot As XmlNode = xmlDoc.DocumentElement

                ' The root name is upper-cased before the comparison, so "mu" and "Mu" are
                ' accepted too. Any other root shows a localized error, formatted with the file
                ' name and a line break, and returns before any table is touched.
                If Not String.Equals(xRoot.Name.ToUpper(), "MU") Then
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_mu_simple_xml"), strFileName, vbNewLine), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' These seven maps, from optional attribute name to DataColumn, start as Nothing
                ' and are handed to LoadOptionalAttributesStructureFile. Each feature loader later
                ' copies the XML attribute of every key into the column of the same name. A map
                ' that is still Nothing or empty when a loader runs makes that loader skip the
                ' optional-attribute step entirely.
                Dim _dicOptionalAttributesUzel As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesPotrubi As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesCS As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesOtvor As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesPrelivUsek As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesPovodi As Dictionary(Of String, DataColumn) = Nothing
                Dim _dicOptionalAttributesUzlovyVtok As Dictionary(Of String, DataColumn) = Nothing
                LoadOptionalAttributesStructureFile( _
                    _dicOptionalAttributesUzel, _
                    _dicOptionalAttributesPotrubi, _
                    _dicOptionalAttributesCS, _
                    _dicOptionalAttributesPrelivUsek, _
                    _dicOptionalAttributesOtvor, _
                    _dicOptionalAttributesPovodi, _
                    _dicOptionalAttributesUzlovyVtok _
                    )

                ' Each table is fetched once here and passed ByRef to the loaders, and the same
                ' references are assigned back at the end. Note that sTableUzel is the "c_data"
                ' table, which receives structure data and patterns. The node features that lines,
                ' pumps, weirs and orifices connect to live in sTableUzelVykres, the "k_uzel"
                ' table.
                Dim sTableUzel As IFeatureTable = unEdService.Table("c_data")
                Dim sTableMaterial As IFeatureTable = unEdService.Table("c_material")
                Dim sTableProfil As IFeatureTable = unEdService.Table("c_profil_nazev")
                Dim sTableProfilType As IFeatureTable = unEdService.Table("c_profil_typ")
                Dim sTableUzelVykres As IFeatureTable = unEdService.Table("k_uzel")
                Dim sTableUsekVykres As IFeatureTable = unEdService.Table("k_usek")
                Dim sTableCS As IFeatureTable = unEdService.Table("k_cerpadlo")
                Dim sTableOK As IFeatureTable = unEdService.Table("k_preliv")
                Dim sTableOV As IFeatureTable = unEdService.Table("k_otvor")
                Dim sTablePovodi As IFeatureTable = unEdService.Table("povodi")
                Dim sTableUzlovyVtok As IFeatureTable = unEdService.Table("uzlovy_vtok")

                Dim nodeList As System.Xml.XmlNodeList
                ' Only Group elements directly under the root are selected. A root without any of
                ' them skips all loading but still reaches the write-back further down.
                nodeList = xRoot.SelectNodes("Group")

                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    ' These variables carry state between loop iterations. The dictionaries built
                    ' by the header groups (ms_Tab, ms_DPPattern, ms_CRS, msm_CatchCon and the
                    ' msm_HMod groups) wait here for their detail groups or for
                    ' UpdateCatchmentData. A detail group that arrives before its header finds
                    ' Nothing and is skipped without any message.
                    Dim DR_HydTabStrukData As Dictionary(Of String, structDataRelation) = Nothing
                    Dim DR_Patterns As Dictionary(Of String, structDataRelation) = Nothing
                    Dim ProfileDictionary As Dictionary(Of String, Integer) = Nothing
                    ' The model type defaults to 1. Without an msm_Project group, or with one
                    ' placed after the msm_HMod groups, only msm_HModA is read for impervious
                    ' areas and parameter sets.
                    Dim HydrologicalModelType As Integer = 1
                    Dim CatchmentConnectionDictionary As Dictionary(Of String, String) = Nothing
                    Dim CatchmentImperviousAreaDictionary As Dictionary(Of String, Double) = Nothing
                    Dim CatchmentParameterSetDictionary As Dictionary(Of String, String) = Nothing

                    Dim node As XmlNode
                    Dim xmlNodeListName As String = String.Empty
                    ' Groups are handled strictly in the order they appear in the file. Each
                    ' iteration sees only one group, so every ordering rule below depends on the
                    ' file layout, not on this loop.
                    For i As Integer = 0 To nodeList.Count - 1
                        node = nodeList.Item(i)
                        xmlNodeListName = GetElementAttributeValue(node, "Name")
                        ' Group names are matched exactly and case-sensitively. Any unrecognized
                        ' name falls through the Select, and its rows are ignored.
                        Select Case xmlNodeListName
                            Case "msm_HParA"
                                ' Both parameter tables are optional. A group is read only when
                                ' unEdService already holds a table of that name, and that table
                                ' is assigned back right away instead of with the others at the
                                ' end.
                                If unEdService.Tables.ContainsKey("msm_HParA") Then
                                    Dim sTableHydParA As IFeatureTable = unEdService.Table("msm_HParA")
                                    LoadDomainTable_msm_HParA(nodeList.Item(i), sTableHydParA)
                                    unEdService.Table("msm_HParA") = sTableHydParA
                                End If

                            Case "msm_PasReg"
                                If unEdService.Tables.ContainsKey("msm_PasReg") Then
                                    Dim sTablePasReg As IFeatureTable = unEdService.Table("msm_PasReg")
                                    LoadDomainTable_msm_PasReg(nodeList.Item(i), sTablePasReg)
                                    unEdService.Table("msm_PasReg") = sTablePasReg
                                End If

                            ' ms_Tab supplies only ids, type numbers and descriptions. The value
                            ' rows come in ms_TabD, which is skipped unless this dictionary
                            ' already exists.
                            Case "ms_Tab"
                                DR_HydTabStrukData = GetDataRelationDictionary(nodeList.Item(i))

                            Case "ms_TabD"
                                ' DR_HydTabStrukData stays Nothing until an ms_Tab group has been
                                ' read. An ms_TabD placed earlier in the file is therefore dropped
                                ' entirely, not deferred.
                                If Not DR_HydTabStrukData Is Nothing Then
                                    LoadDataRelation(nodeList.Item(i), sTableUzel, DR_HydTabStrukData)
                                End If

                            ' ms_DPPattern gives each pattern a header entry. ms_DPPatternD then
                            ' supplies the time steps and values, but only once this dictionary
                            ' exists.
                            Case "ms_DPPattern"
                                DR_Patterns = GetPatternsDictionary(nodeList.Item(i))

                            Case "ms_DPPatternD"
                                If Not DR_Patterns Is Nothing Then
                                    LoadPatterns(nodeList.Item(i), sTableUzel, DR_Patterns)
                                End If

                            Case "ms_Material"
                                LoadMaterialTable(nodeList.Item(i), sTableMaterial)

                            ' ms_CRS maps each cross-section id to its type number. ms_CRSD
                            ' supplies the points and is skipped when no ms_CRS group came before
                            ' it.
                            Case "ms_CRS"
                                ProfileDictionary = GetProfileDictionary(nodeList.Item(i))

                            Case "ms_CRSD"
                                If Not ProfileDictionary Is Nothing Then
                                    LoadProfileTable(nodeList.Item(i), sTableProfil, sTableProfilType, ProfileDictionary)
                                End If

                            ' The value read here decides which of the four msm_HMod groups below
                            ' is used. Any later msm_Project group replaces it.
                            Case "msm_Project"
                                HydrologicalModelType = GetHydrologicalModelFromProjectTable(nodeList.Item(i))

                            ' The connection map is stored here and is applied only after the
                            ' loop, so msm_CatchCon may come before or after ms_Catchment.
                            Case "msm_CatchCon"
                                CatchmentConnectionDictionary = GetCatchmentConnectionDictionary(nodeList.Item(i))

                            ' Each model group is read only when its number matches the project
                            ' model type: A for 1, B for 2, C for 3 or 4, and UHM for 10. Only
                            ' model A also supplies parameter-set ids. Under any other model
                            ' number, no impervious map is built at all.
                            Case "msm_HModA"
                                If HydrologicalModelType = 1 Then
                                    CatchmentImperviousAreaDictionary = GetCatchmentImperviousAreaDictionary(nodeList.Item(i), HydrologicalModelType)
                                    CatchmentParameterSetDictionary = GetCatchmentParameterSetDictionary(nodeList.Item(i))
                                End If

                            Case "msm_HModB"
                                If HydrologicalModelType = 2 Then
                                    CatchmentImperviousAreaDictionary = GetCatchmentImperviousAreaDictionary(nodeList.Item(i), HydrologicalModelType)
                                End If

                            Case "msm_HModC"
                                If HydrologicalModelType = 3 OrElse HydrologicalModelType = 4 Then
                                    CatchmentImperviousAreaDictionary = GetCatchmentImperviousAreaDictionary(nodeList.Item(i), HydrologicalModelType)
                                End If

                            Case "msm_HModUHM"
                                If HydrologicalModelType = 10 Then
                                    CatchmentImperviousAreaDictionary = GetCatchmentImperviousAreaDictionary(nodeList.Item(i), HydrologicalModelType)
                                End If

                            ' Nodes should be loaded before links, pumps, weirs and orifices,
                            ' because those look up their end nodes in sTableUzelVykres as each
                            ' row is created. Endpoints that cannot be found at that time are
                            ' retried by UpdateLineFeatureConnection after the loop.
                            Case "msm_Node"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))
                                LoadNodeTable(nodeList.Item(i), sTableUzelVykres, _dicOptionalAttributesUzel)

                            Case "msm_Link"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))
                                LoadLinkTable(nodeList.Item(i), sTableUsekVykres, sTableUzelVykres, sTableProfil, sTableProfilType, sTableMaterial, _dicOptionalAttributesPotrubi)

                            Case "msm_Pump"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pumps_table"))
                                LoadPumpTable(nodeList.Item(i), sTableCS, sTableUzelVykres, _dicOptionalAttributesCS)

                            Case "msm_Weir"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_weir_table"))
                                LoadWeirTable(nodeList.Item(i), sTableOK, sTableUzelVykres, _dicOptionalAttributesPrelivUsek)

                            Case "msm_Orifice"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_orifice_table"))
                                LoadOrificeTable(nodeList.Item(i), sTableOV, sTableUzelVykres, sTableProfil, sTableProfilType, _dicOptionalAttributesOtvor)

                            Case "ms_Catchment"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"))
                                LoadCatchmentTable(nodeList.Item(i), sTablePovodi, sTableUzelVykres, _dicOptionalAttributesPovodi)

                            ' Load allocations connect to a node by the id given in the row, so
                            ' they do not depend on nodes having been loaded first.
                            Case "ms_LALoadAlloc"
                                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_node_inflow_table"))
                                LoadLoadAllocationTable(nodeList.Item(i), sTableUzlovyVtok, _dicOptionalAttributesUzlovyVtok)
                        End Select
                    Next i

                    ' This runs once, after every group, so connections, impervious shares and
                    ' parameter sets reach the catchments whatever order their groups had in the
                    ' file.
                    UpdateCatchmentData(sTablePovodi, CatchmentConnectionDictionary, CatchmentImperviousAreaDictionary, CatchmentParameterSetDictionary)

                    ' Each call fills in only connections that are still invalid, which covers
                    ' features read before the node group. The load allocation table is not passed
                    ' here, because its connection comes straight from an id in its rows.
                    UpdateLineFeatureConnection(sTableUsekVykres, sTableUzelVykres)
                    UpdateLineFeatureConnection(sTableCS, sTableUzelVykres)
                    UpdateLineFeatureConnection(sTableOK, sTableUzelVykres)
                    UpdateLineFeatureConnection(sTableOV, sTableUzelVykres)
                End If

                ' The write-back runs on every path that passes the root check, including a file
                ' with no Group elements. It is skipped only when an exception reaches the handler
                ' below.
                unEdService.Table("c_material") = sTableMaterial
                unEdService.Table("c_profil_typ") = sTableProfilType
                unEdService.Table("c_profil_nazev") = sTableProfil
                unEdService.Table("k_uzel") = sTableUzelVykres
                unEdService.Table("k_usek") = sTableUsekVykres
                unEdService.Table("k_cerpadlo") = sTableCS
                unEdService.Table("k_preliv") = sTableOK
                unEdService.Table("k_otvor") = sTableOV
                unEdService.Table("povodi") = sTablePovodi
                unEdService.Table("uzlovy_vtok") = sTableUzlovyVtok
            End If

        Catch er As Exception
            ' The exception is logged under this routine's name, and no message box is shown to
            ' the user.
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:OpenMikeUrbanSimpleXMLFile", er, "")
        End Try
    End Sub


#Region "import domain tables from xml"

    ''' <summary>
    ''' Inserts or updates rows of the msm_HParA table, keyed on MUID. Missing attributes fall back
    ''' to fixed defaults, so a row that has only an MUID still yields a complete record. Rows
    ''' without an MUID are skipped and change nothing.
    ''' </summary>
    Private Sub LoadDomainTable_msm_HParA(ByVal root As XmlNode, ByRef sTable_msm_HParA As IFeatureTable)
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim dtr() As DataRow
                    Dim strVal As String = String.Empty

                    Dim strMUID As String = String.Empty
                    Dim strTACurveID As String = String.Empty
                    Dim dblRedFac As Double = 0
                    Dim dblInitialLoss As Double = 0
                    Dim dblTAC As Double = 0
                    Dim iTACT As Integer = 0
                    Dim iTAMethod As Integer = 0

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        ' Progress is reported as a whole percentage of rows processed, and it is
                        ' pushed only when that percentage changes. With 40 rows, row 3 gives
                        ' CInt(100*3/40) = CInt(7.5) = 8, since CInt rounds halves to even. Row 0
                        ' gives 0, which matches the initial report. The same scheme recurs in
                        ' every loop below.
                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                        If strVal.Length > 0 Then
                            strMUID = strVal

                            ' Each attribute read assigns its variable either the parsed value or
                            ' a default, so nothing carries over from the previous row. RedFactor
                            ' and TACoeff default to 1, InitLoss to 0.006, ConcTime to 7,
                            ' TAMethodNo to 1, and TACurveID to empty text.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "RedFactor")
                            If strVal.Length > 0 Then
                                dblRedFac = CDbl(StringToNumber(strVal))
                            Else
                                dblRedFac = 1
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "InitLoss")
                            If strVal.Length > 0 Then
                                dblInitialLoss = CDbl(StringToNumber(strVal))
                            Else
                                dblInitialLoss = 0.006
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "ConcTime")
                            If strVal.Length > 0 Then
                                ' ConcTime and TAMethodNo go through CInt without StringToNumber.
                                ' Decimal text is therefore rounded to a whole number, and
                                ' non-numeric text throws, which ends this group at the handler
                                ' below.
                                iTACT = CInt(strVal)
                            Else
                                iTACT = 7
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "TAMethodNo")
                            If strVal.Length > 0 Then
                                iTAMethod = CInt(strVal)
                            Else
                                iTAMethod = 1
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "TACurveID")
                            If strVal.Length > 0 Then
                                strTACurveID = strVal
                            Else
                                strTACurveID = String.Empty
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "TACoeff")
                            If strVal.Length > 0 Then
                                dblTAC = CDbl(StringToNumber(strVal))
                            Else
                                dblTAC = 1
                            End If

                            ' Single quotes in the MUID are doubled for the DataTable filter, so
                            ' A'1 becomes MUID='A''1'. Only the first matching row is updated. Any
                            ' further rows with the same MUID keep their old values.
                            dtr = sTable_msm_HParA.DataTable.Select(String.Format("MUID='{0}'", strMUID.Replace("'", "''")))
                            If dtr.Length > 0 Then
                                UpdateHParA(dtr(0), dblRedFac, dblInitialLoss, iTACT, iTAMethod, strTACurveID, dblTAC)
                            Else
                                InsertNewHParA(sTable_msm_HParA, strMUID, dblRedFac, dblInitialLoss, iTACT, iTAMethod, strTACurveID, dblTAC)
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadDomainTable_msm_HParA", er, "")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same insert-or-update scheme to msm_PasReg, keyed on LinkID, but writes the
    ''' columns directly. An existing row is changed in place. A new row is filled completely and
    ''' appended only at the end of its iteration, so a row that throws halfway through is never
    ''' added.
    ''' </summary>
    Private Sub LoadDomainTable_msm_PasReg(ByVal root As XmlNode, ByRef sTable_msm_PasReg As IFeatureTable)
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim bNewData As Boolean = False
                    Dim dtr() As DataRow
                    Dim dtR2 As DataRow
                    Dim strVal As String = String.Empty
                    Dim strID As String
                    Dim iType As Integer = -1

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "LinkID")
                        If strVal.Length > 0 Then

                            strID = strVal
                            dtr = sTable_msm_PasReg.DataTable.Select(String.Format("LinkID='{0}'", strID.Replace("'", "''")))
                            If dtr.Length > 0 Then
                                dtR2 = dtr(0)
                                bNewData = False
                            Else
                                dtR2 = sTable_msm_PasReg.DataTable.NewRow
                                dtR2("LinkID") = strID
                                bNewData = True
                            End If

                            ' TypeNo is remapped before it is stored: 1 becomes 3 and 2 stays 2.
                            ' Any other number is stored as read, so 5 stays 5, and a missing
                            ' attribute stores -1.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                            If strVal.Length > 0 Then
                                iType = CInt(StringToNumber(strVal))
                            Else
                                iType = -1
                            End If
                            Select Case iType
                                Case 1
                                    iType = 3
                                Case 2
                                    iType = 2
                            End Select
                            dtR2("TypeNo") = iType

                            ' Missing text attributes store DBNull rather than an empty string. On
                            ' an existing row this clears the value it held before.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "FunctionID")
                            If strVal.Length > 0 Then
                                dtR2("FunctionID") = strVal
                            Else
                                dtR2("FunctionID") = DBNull.Value
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "ControlNodeAID")
                            If strVal.Length > 0 Then
                                dtR2("ControlNodeAID") = strVal
                            Else
                                dtR2("ControlNodeAID") = DBNull.Value
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "ControlNodeBID")
                            If strVal.Length > 0 Then
                                dtR2("ControlNodeBID") = strVal
                            Else
                                dtR2("ControlNodeBID") = DBNull.Value
                            End If

                            If bNewData Then sTable_msm_PasReg.DataTable.Rows.Add(dtR2)
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadDomainTable_msm_PasReg", er, "")
        End Try
    End Sub

#End Region


#Region "import data structure data from xml"

    ''' <summary>
    ''' Builds the map from table id (MUID) to type number and description that LoadDataRelation
    ''' uses for the ms_TabD rows. A row needs both MUID and TypeNo, while Description is optional.
    ''' A repeated MUID makes Dictionary.Add throw; the handler logs it, and the map returned holds
    ''' only the rows read before the duplicate.
    ''' </summary>
    Private Function GetDataRelationDictionary(ByVal root As XmlNode) As Dictionary(Of String, structDataRelation)
        Dim DataRelationDictionary As New Dictionary(Of String, structDataRelation)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strTabID As String = String.Empty
                    Dim strDescr As String = String.Empty
                    Dim iTypeNo As Integer = 0

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                        If strVal.Length > 0 Then
                            strTabID = strVal
                            strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                            If strVal.Length > 0 Then
                                ' TypeNo is converted with CInt directly. Non-numeric text throws
                                ' and cuts the map short, just like a duplicate id.
                                iTypeNo = CInt(strVal)
                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    strDescr = strVal
                                Else
                                    strDescr = String.Empty
                                End If
                                DataRelationDictionary.Add(strTabID, New structDataRelation(iTypeNo, strDescr))
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetDataRelationDictionary", ex, "")
        End Try
        Return DataRelationDictionary
    End Function
    ''' <summary>
    ''' Collects value rows into runs by TabID and passes each finished run to
    ''' AddDataToDataRelationTable. A run ends whenever the TabID differs from the previous kept
    ''' row, so one id's rows are expected to be contiguous. TabIDs A, A, B, A give the runs A(2),
    ''' B(1) and A(1), and the second A run meets the existing-data check with the same id. Rows
    ''' without a TabID are skipped and do not end a run.
    ''' </summary>
    Private Sub LoadDataRelation(ByVal root As XmlNode, ByRef sTableStructData As IFeatureTable, ByRef DataRelationDictionary As Dictionary(Of String, structDataRelation))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim DR_Key As String = String.Empty
                    Dim v1 As New List(Of Double)
                    Dim v2 As New List(Of Double)
                    Dim v3 As New List(Of Double)

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "TabID")
                        If strVal.Length > 0 Then
                            If Not strVal.Equals(DR_Key) Then

                                '--- add data to unEd structure data tables and Clear variables
                                If DR_Key.Length > 0 Then
                                    ' The run being closed is stored only when its id is in the
                                    ' ms_Tab map. Ids that are unknown there are read in full and
                                    ' then discarded.
                                    If DataRelationDictionary.ContainsKey(DR_Key) Then
                                        AddDataToDataRelationTable(DR_Key, DataRelationDictionary.Item(DR_Key), v1, v2, v3, sTableStructData)
                                    End If
                                    DR_Key = String.Empty
                                    v1.Clear()
                                    v2.Clear()
                                    v3.Clear()
                                End If

                                DR_Key = strVal
                            End If

                            ' Each missing Value1, Value2 or Value3 adds 0, so the three lists
                            ' stay the same length and index-aligned for the insert.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "Value1")
                            If strVal.Length > 0 Then
                                v1.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v1.Add(0)
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "Value2")
                            If strVal.Length > 0 Then
                                v2.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v2.Add(0)
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "Value3")
                            If strVal.Length > 0 Then
                                v3.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v3.Add(0)
                            End If
                        End If
                    Next i

                    ' The last run is flushed here, because no change of TabID ever closes it.
                    If DR_Key.Length > 0 Then
                        If DataRelationDictionary.ContainsKey(DR_Key) Then
                            AddDataToDataRelationTable(DR_Key, DataRelationDictionary.Item(DR_Key), v1, v2, v3, sTableStructData)
                        End If
                        DR_Key = String.Empty
                        v1.Clear()
                        v2.Clear()
                        v3.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadDataRelation", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Translates the source type number into one of three kinds of structure data and inserts the
    ''' run unless StructDataAlreadyExists reports that id and kind. Types 1, 4 and 6 map to 3; 2
    ''' and 5 map to 2; 31 maps to 1; anything else maps to 0, which inserts nothing. Kind 1 goes to
    ''' InsertNewGeometryData with all three lists. Kinds 2 and 3 go to InsertNewQHData with Value1
    ''' and Value2 only, so Value3 is not used for them.
    ''' </summary>
    Private Sub AddDataToDataRelationTable( _
        ByVal strID As String, _
        ByVal structDR As structDataRelation, _
        ByRef v1 As List(Of Double), _
        ByRef v2 As List(Of Double), _
        ByRef v3 As List(Of Double), _
        ByRef sTableStructData As IFeatureTable _
        )
        Try
            Dim iType As Integer
            Select Case structDR.TypeNo
                Case 1, 4, 6
                    iType = 3
                Case 2, 5
                    iType = 2
                Case 31
                    iType = 1
                Case Else
                    iType = 0
            End Select

            If iType > 0 AndAlso Not StructDataAlreadyExists(sTableStructData, strID, iType) Then
                ' The mapped kind is written into structDR before the insert, so the stored record
                ' carries 1, 2 or 3 rather than the source number.
                structDR.TypeNo = iType
                If iType = 1 Then
                    InsertNewGeometryData(sTableStructData, strID, structDR, v1.ToArray, v2.ToArray, v3.ToArray)
                ElseIf iType = 2 Or iType = 3 Then
                    InsertNewQHData(sTableStructData, strID, structDR, v1.ToArray, v2.ToArray)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:AddDataToDataRelationTable", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the pattern header map from MUID to a structDataRelation whose type number is always
    ''' 5 and whose description holds the DeltaT text as read, or empty text when it is absent. As
    ''' with ms_Tab, a duplicate MUID throws and leaves only the rows read before it.
    ''' </summary>
    Private Function GetPatternsDictionary(ByVal root As XmlNode) As Dictionary(Of String, structDataRelation)
        Dim PatternsDictionary As New Dictionary(Of String, structDataRelation)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strTabID As String = String.Empty
                    Dim strDescr As String = String.Empty
                    Dim iTypeNo As Integer = 5

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                        If strVal.Length > 0 Then
                            strTabID = strVal

                            strVal = GetElementAttributeValue(nodeList.Item(i), "DeltaT")
                            If strVal.Length > 0 Then
                                strDescr = strVal
                            Else
                                strDescr = String.Empty
                            End If

                            PatternsDictionary.Add(strTabID, New structDataRelation(iTypeNo, strDescr))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetPatternsDictionary", ex, "")
        End Try
        Return PatternsDictionary
    End Function
    ''' <summary>
    ''' Groups ms_DPPatternD rows into runs by PatternID, contiguous in the same way as
    ''' LoadDataRelation, and inserts each run with InsertNewQHData directly. Because it bypasses
    ''' AddDataToDataRelationTable, the header's type 5 is passed unmapped and there is no
    ''' existing-data check. Runs whose pattern is missing from the header map are discarded.
    ''' </summary>
    Private Sub LoadPatterns(ByVal root As XmlNode, ByRef sTableStructData As IFeatureTable, ByRef PatternsDictionary As Dictionary(Of String, structDataRelation))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim DR_Key As String = String.Empty
                    Dim t1 As New List(Of Double)
                    Dim t2 As New List(Of Double)
                    Dim v As New List(Of Double)
                    Dim tp As TimeSpan
                    tp = New TimeSpan

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "PatternID")
                        If strVal.Length > 0 Then
                            If Not strVal.Equals(DR_Key) Then

                                '--- add data to unEd structure data tables and Clear variables
                                If DR_Key.Length > 0 Then
                                    If PatternsDictionary.ContainsKey(DR_Key) Then
                                        ' The DPValue list goes in as the first series and the
                                        ' interval start times as the second.
                                        InsertNewQHData(sTableStructData, DR_Key, PatternsDictionary(DR_Key), v.ToArray, t1.ToArray)
                                    End If
                                    DR_Key = String.Empty
                                    t1.Clear()
                                    t2.Clear()
                                    v.Clear()
                                End If

                                DR_Key = strVal
                            End If

                            ' Interval times are parsed as TimeSpan and stored as fractions of a
                            ' day, so "06:00:00" gives 0.25 and "1.12:00:00" gives 1.5. A missing
                            ' attribute, or text that does not parse, stores 0, which keeps the
                            ' lists aligned.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "IntervalBegin")
                            If strVal.Length > 0 AndAlso TimeSpan.TryParse(strVal, tp) Then
                                t1.Add(tp.TotalDays)
                            Else
                                t1.Add(0)
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "IntervalEnd")
                            If strVal.Length > 0 AndAlso TimeSpan.TryParse(strVal, tp) Then
                                t2.Add(tp.TotalDays)
                            Else
                                t2.Add(0)
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "DPValue")
                            If strVal.Length > 0 Then
                                v.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v.Add(0)
                            End If
                        End If
                    Next i

                    If DR_Key.Length > 0 Then
                        If PatternsDictionary.ContainsKey(DR_Key) Then
                            InsertNewQHData(sTableStructData, DR_Key, PatternsDictionary(DR_Key), v.ToArray, t1.ToArray)
                        End If
                        DR_Key = String.Empty
                        t1.Clear()
                        t2.Clear()
                        v.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadPatterns", ex, "")
        End Try
    End Sub

#End Region


#Region "import material domain table from xml"

    ''' <summary>
    ''' Inserts or updates materials, matching MUID against the nazev column. The Metadata block is
    ''' scanned first to decide whether Manning values must be inverted before they are stored.
    ''' </summary>
    Private Sub LoadMaterialTable(ByVal root As XmlNode, ByRef sTableMaterial As IFeatureTable)
        Dim nodeList As System.Xml.XmlNodeList
        Try
            '--- check metadata
            Dim node As XmlNode
            Dim bManning As Boolean = False
            node = root.SelectSingleNode("Metadata")
            If Not node Is Nothing Then

                nodeList = node.SelectNodes("Field")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim strName As String = String.Empty

                    ' The scan stops at the first field named Manning, and bManning is set only
                    ' when that field's Unit is also "Manning". Both comparisons are exact and
                    ' case-sensitive. With no Metadata block, or no such field, values are stored
                    ' as read.
                    For i As Integer = 0 To nodeList.Count - 1
                        If GetElementAttributeValue(nodeList.Item(i), "Name").Equals("Manning") Then
                            If Not GetElementAttributeValue(nodeList.Item(i), "Unit").Equals("Manning") Then
                                Exit For
                            Else
                                bManning = True
                                Exit For
                            End If
                        End If
                    Next i
                End If
            End If

            node = root.SelectSingleNode("Rows")
            If Not node Is Nothing Then
                nodeList = node.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim dtr() As DataRow
                    Dim strVal As String = String.Empty

                    Dim dblEQRough As Double = 0
                    Dim dblManning As Double = 0
                    Dim strMaterialName As String = String.Empty
                    Dim strMaterialAbbr As String = String.Empty

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                        If strVal.Length > 0 Then
                            strMaterialName = strVal

                            ' A missing EQRough stores 0.000001, and a missing Manning value
                            ' stores 0.014. The inversion below applies only to values actually
                            ' read from the row.
                            strVal = GetElementAttributeValue(nodeList.Item(i), "EQRough")
                            If strVal.Length > 0 Then
                                dblEQRough = CDbl(StringToNumber(strVal))
                            Else
                                dblEQRough = 0.000001
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "Manning")
                            If strVal.Length > 0 Then
                                dblManning = CDbl(StringToNumber(strVal))
                                ' When the metadata flag is set, the value is inverted, so 80
                                ' becomes 0.0125. A value of 0 gives positive infinity in Double
                                ' arithmetic rather than an exception.
                                If bManning Then dblManning = 1 / dblManning
                            Else
                                dblManning = 0.014
                            End If

                            ' Quotes are doubled as for msm_HParA. Only the first material with
                            ' this name is updated.
                            dtr = sTableMaterial.DataTable.Select(String.Format("nazev='{0}'", strMaterialName.Replace("'", "''")))
                            If dtr.Length > 0 Then
                                UpdateMaterial(dtr(0), dblEQRough, dblManning)
                            Else
                                ' A new material's abbreviation is the first two characters of its
                                ' name, so Concrete gives Co; a one-letter name is its own
                                ' abbreviation.
                                strMaterialAbbr = strMaterialName.ToString.Substring(0, Math.Min(2, strMaterialName.Length))
                                InsertNewMaterial(sTableMaterial, strMaterialName, strMaterialAbbr, dblEQRough, dblManning)
                            End If
                        End If

                    Next i
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadMaterialTable", er, "")
        End Try
    End Sub

#End Region


#Region "import profiles to profile domain table from xml"

    ''' <summary>
    ''' Maps each cross-section MUID to its TypeNo for LoadProfileTable. Rows need both attributes.
    ''' Non-numeric TypeNo text or a repeated MUID throws, and the map returned keeps only the rows
    ''' read before it.
    ''' </summary>
    Private Function GetProfileDictionary(ByVal root As XmlNode) As Dictionary(Of String, Integer)
        Dim ProfileDictionary As New Dictionary(Of String, Integer)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strTabID As String = String.Empty
                    Dim iTypeNo As Integer = 0

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                        If strVal.Length > 0 Then
                            strTabID = strVal
                            strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                            If strVal.Length > 0 Then
                                iTypeNo = CInt(strVal)
                                ProfileDictionary.Add(strTabID, iTypeNo)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetProfileDictionary", ex, "")
        End Try
        Return ProfileDictionary
    End Function
    ''' <summary>
    ''' Makes sure profile type 0 exists under the localized user-type name, then groups ms_CRSD
    ''' points into runs by CrsID, contiguous as in LoadDataRelation. Each run whose id is in the
    ''' ms_CRS map goes to AddProfileToTable. HX values form the first list and WZ values the
    ''' second, and missing values become 0 so the lists stay aligned.
    ''' </summary>
    Private Sub LoadProfileTable(ByVal root As XmlNode, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable, ByRef ProfileDictionary As Dictionary(Of String, Integer))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                InsertNewProfileType(sTableProfilType, 0, unEdService.GetLanguageCorrectTextOfItem("unEd.Import.user_type"))
            End If

            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim DR_Key As String = String.Empty
                    Dim v1 As New List(Of Double)
                    Dim v2 As New List(Of Double)

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "CrsID")
                        If strVal.Length > 0 Then
                            If Not strVal.Equals(DR_Key) Then

                                '--- add data to unEd structure data tables and Clear variables
                                If DR_Key.Length > 0 Then
                                    If ProfileDictionary.ContainsKey(DR_Key) Then
                                        AddProfileToTable(DR_Key, ProfileDictionary.Item(DR_Key), v1, v2, sTableProfil)
                                    End If
                                    DR_Key = String.Empty
                                    v1.Clear()
                                    v2.Clear()
                                End If

                                DR_Key = strVal

                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "HX")
                            If strVal.Length > 0 Then
                                v1.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v1.Add(0)
                            End If

                            strVal = GetElementAttributeValue(nodeList.Item(i), "WZ")
                            If strVal.Length > 0 Then
                                v2.Add(CDbl(StringToNumber(strVal)))
                            Else
                                v2.Add(0)
                            End If
                        End If
                    Next i

                    If DR_Key.Length > 0 Then
                        If ProfileDictionary.ContainsKey(DR_Key) Then
                            AddProfileToTable(DR_Key, ProfileDictionary.Item(DR_Key), v1, v2, sTableProfil)
                        End If
                        DR_Key = String.Empty
                        v1.Clear()
                        v2.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadProfileTable", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Creates one profile row with WKB geometry and a computed width and height, unless
    ''' ProfileAlreadyExists finds strID. Type numbers below 3 become 2 and are written as a line
    ''' string. Type 3 and above become 1 and are written as a polygon.
    ''' </summary>
    Private Sub AddProfileToTable( _
        ByVal strID As String, _
        ByVal iType As Integer, _
        ByRef h As List(Of Double), _
        ByRef w As List(Of Double), _
        ByRef sTableProfil As IFeatureTable _
        )
        Try
            Dim dblWidth As Double = 0
            Dim dblHeight As Double = 0
            If Not ProfileAlreadyExists(sTableProfil, strID, dblWidth, dblHeight) Then
                If iType < 3 Then
                    iType = 2
                Else
                    iType = 1
                End If

                '--- create wkb
                Dim iBuffer As Integer = 0
                Dim bWkb() As Byte = New Byte() {}
                If iType = 1 Then
                    ' Polygon size is 9 header bytes (byte order, type, ring count), then 4 bytes
                    ' for the single ring's point count, then two 8-byte doubles per point. Five
                    ' points give 9 + 4 + 80 = 93 bytes. iBuffer first holds this size, then is
                    ' reset to 0 and passed as the write offset.
                    iBuffer = 9 + (4 + (h.Count * 2 * 8)) '--- WKBPolygon
                    ReDim bWkb(iBuffer - 1)
                    iBuffer = 0
                    SetWKBPolygonToByteArray(h.ToArray, w.ToArray, iBuffer, bWkb)
                ElseIf iType = 2 Then
                    ' Line string size is 9 header bytes (byte order, type, point count) plus 16
                    ' bytes per point, so five points give 89 bytes.
                    iBuffer = 9 + (h.Count * 2 * 8) '--- WKBLineString
                    ReDim bWkb(iBuffer - 1)
                    iBuffer = 0
                    SetWKBLineStringToByteArray(h.ToArray, w.ToArray, iBuffer, bWkb)
                End If

                '--- get profile height and profile width
                GetProfileWidthAndHeight(h.ToArray, w.ToArray, iType, dblWidth, dblHeight)

                ' The profile is inserted with an empty description and the width and height that
                ' GetProfileWidthAndHeight computed from the same two lists.
                InsertNewProfile(sTableProfil, strID, String.Empty, dblWidth, dblHeight, bWkb)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:AddProfileToTable", ex, "")
        End Try
    End Sub

#End Region


#Region "import manholes table from xml"

    ''' <summary>
    ''' Creates a point feature in k_uzel for every row with a usable SHAPE, then fills its DataRow
    ''' from the row's attributes. Defaults apply where attributes are missing: invert level -2,
    ''' ground level 0, and width and length 1. Rows without a geometry are skipped entirely and use
    ''' up no feature number.
    ''' </summary>
    Private Sub LoadNodeTable( _
                ByVal root As XmlNode, _
                ByRef sTableUzel As IFeatureTable, _
                ByRef sOptionalAttributes As Dictionary(Of String, DataColumn) _
                )
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objN As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    ' New feature numbers continue after the features already in the table. With 5
                    ' present, the first imported node gets 5 and the text "6", and the counter
                    ' advances only when a feature is created.
                    Dim iUEID As Integer = sTableUzel.Features.Count
                    Dim iType As Integer = -1
                    Dim iTyp As Integer

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                            objN = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objN.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            ' Without an MUID, the id is built from the row's position in this
                            ' group, so row 7 becomes "MU0007". Skipped rows still use up a
                            ' position, and the same fallback id can appear in other groups.
                            If strVal.Length > 0 Then
                                objN.sellaTiaID = strVal
                            Else
                                objN.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            ' The feature is added to the table before its attributes are written
                            ' through its DataRow.
                            sTableUzel.FeatureAdd(objN)

                            If Not objN Is Nothing Then
                                drNew = objN.DataRow

                                strVal = GetElementAttributeValue(nodeList.Item(i), "InvertLevel")
                                If strVal.Length > 0 Then
                                    drNew("dno") = CDbl(StringToNumber(strVal))
                                Else
                                    drNew("dno") = -2
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "GroundLevel")
                                If strVal.Length > 0 Then
                                    drNew("teren") = CDbl(StringToNumber(strVal))
                                Else
                                    drNew("teren") = 0
                                End If

                                ' TypeNo 2 and 4 both give SubType 210 with c_tvar 2, and 1 gives
                                ' SubType 100 with c_tvar 1. Any other number n gives SubType
                                ' 100·n with c_tvar 2, so 3 gives 300. A missing TypeNo is treated
                                ' like 1.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                    '--- check if node is ditch connection
                                    If iTyp = 2 OrElse iTyp = 4 Then
                                        objN.SubType = 210
                                        drNew("c_tvar") = 2
                                    Else
                                        objN.SubType = 100 * iTyp
                                        If iTyp = 1 Then
                                            drNew("c_tvar") = 1
                                        Else
                                            drNew("c_tvar") = 2
                                        End If
                                    End If
                                Else
                                    objN.SubType = 100
                                    drNew("c_tvar") = 1
                                End If

                                ' The single Diameter value fills both sirka and delka. When it is
                                ' missing, both get 1.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "Diameter")
                                If strVal.Length > 0 Then
                                    drNew("sirka") = CDbl(StringToNumber(strVal))
                                    drNew("delka") = CDbl(StringToNumber(strVal))
                                Else
                                    drNew("sirka") = 1
                                    drNew("delka") = 1
                                End If

                                ' NetTypeNo is kept only within 1 to 3; 0, 4 or a missing
                                ' attribute store -1. iType is reset for every row, so a previous
                                ' row's value never leaks in. Non-numeric text throws and ends the
                                ' group.
                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                ' DATUM is stamped with the local time of the import, not with a
                                ' value from the file.
                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                ' For each key in the optional map, the XML attribute of that name
                                ' is copied into the column of the same name, but only when the
                                ' table has that column. Text columns get the trimmed string.
                                ' Other types pass through StringToNumber and Convert.ChangeType
                                ' to the map column's type, so "12" becomes 12 for an Int32
                                ' column. A missing attribute writes the map column's
                                ' DefaultValue, replacing anything set above under the same name.
                                ' Every feature loader repeats this block.
                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableUzel.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadNodeTable", er, "")
        End Try
    End Sub

#End Region


#Region "import pipes table from xml"

    ''' <summary>
    ''' Creates a line feature in k_usek for every row with a geometry. It sets the profile columns
    ''' according to the cross-section type, then the levels, slope, length, drainage system,
    ''' end-node connections and optional attributes. The material is stored as the trimmed
    ''' MaterialID text.
    ''' </summary>
    Private Sub LoadLinkTable(ByVal root As XmlNode, ByRef sTableUsek As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable, ByRef sTableMaterial As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objL As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTableUsek.Features.Count
                    Dim iType As Integer = -1
                    Dim iTyp As Integer

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                            objL = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objL.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objL.sellaTiaID = strVal
                            Else
                                objL.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTableUsek.FeatureAdd(objL)

                            If Not objL Is Nothing Then
                                drNew = objL.DataRow

                                strVal = GetElementAttributeValue(nodeList.Item(i), "MaterialID")
                                If strVal.Length > 0 Then
                                    drNew("c_material") = strVal.Trim
                                End If

                                iTyp = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                End If

                                ' A missing TypeNo stores -1 in c_profil_typ. Type 6, or any
                                ' number not listed, leaves all profile columns unwritten.
                                Select Case iTyp

                                    Case -1
                                        drNew("c_profil_typ") = -1

                                    Case 1
                                        Dim dblDiameter As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Diameter")
                                        If strVal.Length > 0 Then
                                            dblDiameter = CDbl(StringToNumber(strVal))
                                        End If

                                        drNew("c_profil_typ") = 1
                                        drNew("sirka") = dblDiameter
                                        drNew("vyska") = dblDiameter
                                        ' Diameter 0.3 gives sirka and vyska of 0.3 and the name
                                        ' "DN300". A missing diameter gives "DN0".
                                        drNew("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * dblDiameter))

                                    ' Type 2 refers to a named cross section by CrsID. Profile
                                    ' type 0 is created if no earlier step made it, and the
                                    ' profile is inserted without geometry when it is not already
                                    ' present. sirka and vyska are then written from the two size
                                    ' variables, which start at 0.
                                    Case 2
                                        If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                                            InsertNewProfileType(sTableProfilType, 0, "uživatelský")
                                        End If

                                        Dim dblHeight As Double = 0
                                        Dim dblWidth As Double = 0
                                        Dim bWkb() As Byte = New Byte() {}
                                        Dim strID As String = String.Empty

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "CrsID")
                                        If strVal.Length > 0 Then
                                            strID = strVal.Trim
                                        End If

                                        If Not ProfileAlreadyExists(sTableProfil, strID, dblHeight, dblWidth) Then
                                            InsertNewProfile(sTableProfil, strID, strID, dblHeight, dblWidth, bWkb)
                                        End If

                                        drNew("c_profil_typ") = 0
                                        drNew("sirka") = dblHeight
                                        drNew("vyska") = dblWidth
                                        drNew("c_profil_nazev") = strID

                                    Case 3
                                        Dim dblWidth As Double = 0
                                        Dim dblHeight As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Width")
                                        If strVal.Length > 0 Then
                                            dblWidth = CDbl(StringToNumber(strVal))
                                        End If

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Height")
                                        If strVal.Length > 0 Then
                                            dblHeight = CDbl(StringToNumber(strVal))
                                        End If

                                        drNew("c_profil_typ") = 4
                                        drNew("sirka") = dblWidth
                                        drNew("vyska") = dblHeight
                                        ' Width 1.2 and Height 0.8 give c_profil_typ 4 and the
                                        ' name "OBD1200/800". Each size is multiplied by 1000 and
                                        ' rounded for the name only.
                                        drNew("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblHeight))

                                    Case 4
                                        Dim dblDiameter As Double = 0
                                        Dim dblHeight As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Diameter")
                                        If strVal.Length > 0 Then
                                            dblDiameter = CDbl(StringToNumber(strVal))
                                        End If
                                        ' The height is 1.268 times half the diameter. Diameter
                                        ' 0.6 gives a height of 0.3804, c_profil_typ 3 and the
                                        ' name "600/380".
                                        dblHeight = 1.268 * (dblDiameter / 2)

                                        drNew("c_profil_typ") = 3
                                        drNew("sirka") = dblDiameter
                                        drNew("vyska") = dblHeight
                                        drNew("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * dblDiameter), CInt(1000 * dblHeight))

                                    Case 5
                                        Dim dblDiameter As Double = 0
                                        Dim dblWidth As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Diameter")
                                        If strVal.Length > 0 Then
                                            dblDiameter = CDbl(StringToNumber(strVal))
                                        End If
                                        ' The width is two thirds of the diameter. Diameter 0.9
                                        ' gives a width of 0.6, c_profil_typ 2 and the name
                                        ' "600/900", with the width first.
                                        dblWidth = dblDiameter * (2 / 3)

                                        drNew("c_profil_typ") = 2
                                        drNew("sirka") = dblWidth
                                        drNew("vyska") = dblDiameter
                                        drNew("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblDiameter))

                                    Case 6

                                End Select

                                strVal = GetElementAttributeValue(nodeList.Item(i), "UpLevel")
                                If strVal.Length > 0 Then
                                    drNew("vtok") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "DwLevel")
                                If strVal.Length > 0 Then
                                    drNew("vytok") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Slope_C")
                                If strVal.Length > 0 Then
                                    ' Slope_C is multiplied by 10 before it is stored, so 0.5
                                    ' becomes 5.
                                    drNew("sklon") = 10 * CDbl(StringToNumber(strVal))
                                End If

                                ' The length is taken from Length, then Length_C, then _Length, in
                                ' that order. When none of them is present, delka is not written.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "Length")
                                If strVal.Length > 0 Then
                                    drNew("delka") = CDbl(StringToNumber(strVal))
                                Else
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "Length_C")
                                    If strVal.Length > 0 Then
                                        drNew("delka") = CDbl(StringToNumber(strVal))
                                    Else
                                        strVal = GetElementAttributeValue(nodeList.Item(i), "_Length")
                                        If strVal.Length > 0 Then
                                            drNew("delka") = CDbl(StringToNumber(strVal))
                                        End If
                                    End If
                                End If

                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                ' End nodes come from GetNodeID on k_uzel at the first and last
                                ' vertex, so only nodes loaded by now can match. Connections that
                                ' end up invalid are retried by UpdateLineFeatureConnection after
                                ' all groups.
                                objL.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(0)))
                                objL.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(geom.Vertexes.Count - 1)))

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableUsek.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadLinkTable", er, "")
        End Try
    End Sub

#End Region


#Region "import pumps table from xml"

    ''' <summary>
    ''' Pumps become line features in k_cerpadlo, created and numbered the same way as links, with
    ''' their own attribute mapping and end-node connections.
    ''' </summary>
    Private Sub LoadPumpTable(ByVal root As XmlNode, ByRef sTableCS As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objCS As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTableCS.Features.Count
                    Dim iType As Integer = -1
                    Dim iTyp As Integer

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                            objCS = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objCS.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objCS.sellaTiaID = strVal
                            Else
                                objCS.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTableCS.FeatureAdd(objCS)

                            If Not objCS Is Nothing Then
                                drNew = objCS.DataRow

                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                ' SubType starts at -1 and changes only for a known CapTypeNo.
                                ' Value 1 gives c_vypocet_typ 4 and SubType 1, 2 gives 3 and
                                ' SubType 2, and 3 gives 2 and SubType 1. Other values leave
                                ' c_vypocet_typ unwritten.
                                objCS.SubType = -1

                                strVal = GetElementAttributeValue(nodeList.Item(i), "CapTypeNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                    If iTyp = 1 Then
                                        drNew("c_vypocet_typ") = 4
                                        objCS.SubType = 1
                                    ElseIf iTyp = 2 Then
                                        drNew("c_vypocet_typ") = 3
                                        objCS.SubType = 2
                                    ElseIf iTyp = 3 Then
                                        drNew("c_vypocet_typ") = 2
                                        objCS.SubType = 1
                                    End If
                                End If

                                ' Start level, stop level, duty point and QmaxSetID are written
                                ' only when present. Missing attributes leave their columns
                                ' untouched rather than storing 0.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "StartLevel")
                                If strVal.Length > 0 Then
                                    drNew("zap_hladina") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "StopLevel")
                                If strVal.Length > 0 Then
                                    drNew("vyp_hladina") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "DutyPoint")
                                If strVal.Length > 0 Then
                                    drNew("q_konst") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "QmaxSetID")
                                If strVal.Length > 0 Then
                                    drNew("c_qh_nazev") = strVal
                                End If

                                ' Both ends are resolved from the node table exactly as for links,
                                ' and they get the same retry after the loop when invalid.
                                objCS.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(0)))
                                objCS.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(geom.Vertexes.Count - 1)))

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableCS.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadPumpTable", er, "")
        End Try
    End Sub

#End Region


#Region "import weirs table from xml"

    ''' <summary>
    ''' Weirs become line features in k_preliv, numbered and connected the same way as links. Type,
    ''' method, angle, crest and coefficient attributes each set their own column or the SubType.
    ''' </summary>
    Private Sub LoadWeirTable(ByVal root As XmlNode, ByRef sTableOK As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objOK As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTableOK.Features.Count
                    Dim iType As Integer = -1
                    Dim iTyp As Integer

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                            objOK = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objOK.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objOK.sellaTiaID = strVal
                            Else
                                objOK.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTableOK.FeatureAdd(objOK)

                            If Not objOK Is Nothing Then
                                drNew = objOK.DataRow

                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                strVal = GetElementAttributeValue(nodeList.Item(i), "QHID")
                                If strVal.Length > 0 Then
                                    drNew("c_qh_nazev") = strVal
                                End If

                                ' TypeNo 6 gives c_profil_typ 3, any other present value gives 2,
                                ' and a missing TypeNo leaves the column unwritten. iTyp is then
                                ' reused for MethodNo: 1 gives c_vypocet_typ 4, 2 gives 5, and
                                ' anything else gives -1.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                    If iTyp = 6 Then
                                        drNew("c_profil_typ") = 3
                                    Else
                                        drNew("c_profil_typ") = 2
                                    End If
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "MethodNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                    If iTyp = 1 Then
                                        drNew("c_vypocet_typ") = 4
                                    ElseIf iTyp = 2 Then
                                        drNew("c_vypocet_typ") = 5
                                    Else
                                        drNew("c_vypocet_typ") = -1
                                    End If
                                End If

                                ' AngleNo 0 gives SubType 1 and any other number gives 2, while a
                                ' missing AngleNo keeps -1. Non-numeric AngleNo text throws and
                                ' ends the group.
                                objOK.SubType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "AngleNo")
                                If strVal.Length > 0 Then
                                    If CInt(strVal) = 0 Then objOK.SubType = 1 Else objOK.SubType = 2
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Crestwidth")
                                If strVal.Length > 0 Then
                                    drNew("sirka") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Crestlevel")
                                If strVal.Length > 0 Then
                                    drNew("uroven_hrany") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Coeff")
                                If strVal.Length > 0 Then
                                    drNew("vypocet_hodnota") = CDbl(StringToNumber(strVal))
                                End If

                                ' The weir's ends are looked up at its first and last vertex, like
                                ' every other line feature in this import.
                                objOK.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(0)))
                                objOK.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(geom.Vertexes.Count - 1)))

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableOK.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadWeirTable", er, "")
        End Try
    End Sub

#End Region


#Region "import orifices table from xml"

    ''' <summary>
    ''' Orifices become line features in k_otvor. The cross-section dispatch follows LoadLinkTable
    ''' for types 1 to 3, and SubType is always set to 1.
    ''' </summary>
    Private Sub LoadOrificeTable(ByVal root As XmlNode, ByRef sTableOtvor As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objOV As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTableOtvor.Features.Count
                    Dim iType As Integer = -1
                    Dim iTyp As Integer = -1

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                            objOV = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objOV.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objOV.sellaTiaID = strVal
                            Else
                                objOV.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTableOtvor.FeatureAdd(objOV)

                            If Not objOV Is Nothing Then
                                drNew = objOV.DataRow

                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                ' CrsID is written to c_profil_nazev first. Types 1 and 3 then
                                ' replace it with a generated name and type 2 with the trimmed
                                ' CrsID, while a missing or unlisted TypeNo leaves the raw CrsID.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "CrsID")
                                If strVal.Length > 0 Then
                                    drNew("c_profil_nazev") = strVal
                                End If

                                iTyp = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "TypeNo")
                                If strVal.Length > 0 Then
                                    iTyp = CInt(strVal)
                                End If

                                Select Case iTyp

                                    Case -1
                                        drNew("c_profil_typ") = -1

                                    Case 1
                                        Dim dblRadius As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Diameter")
                                        If strVal.Length > 0 Then
                                            dblRadius = CDbl(StringToNumber(strVal))
                                        End If

                                        drNew("c_profil_typ") = 1
                                        drNew("sirka") = dblRadius
                                        drNew("vyska") = dblRadius
                                        ' Diameter 0.25 gives sirka and vyska of 0.25 and the name
                                        ' "DN250".
                                        drNew("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * dblRadius))

                                    Case 2
                                        If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                                            InsertNewProfileType(sTableProfilType, 0, "uživatelský")
                                        End If

                                        Dim dblHeight As Double = 0
                                        Dim dblWidth As Double = 0
                                        Dim bWkb() As Byte = New Byte() {}
                                        Dim strID As String = String.Empty

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "CrsID")
                                        If strVal.Length > 0 Then
                                            strID = strVal.Trim
                                        End If

                                        If Not ProfileAlreadyExists(sTableProfil, strID, dblHeight, dblWidth) Then
                                            InsertNewProfile(sTableProfil, strID, strID, dblHeight, dblWidth, bWkb)
                                        End If

                                        drNew("c_profil_typ") = 0
                                        drNew("sirka") = dblHeight
                                        drNew("vyska") = dblWidth
                                        drNew("c_profil_nazev") = strID

                                    Case 3
                                        Dim dblWidth As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Width")
                                        If strVal.Length > 0 Then
                                            dblWidth = CDbl(StringToNumber(strVal))
                                        End If

                                        Dim dblHeight As Double = 0

                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Height")
                                        If strVal.Length > 0 Then
                                            dblHeight = CDbl(StringToNumber(strVal))
                                        End If

                                        drNew("c_profil_typ") = 4
                                        drNew("sirka") = dblWidth
                                        drNew("vyska") = dblHeight
                                        drNew("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * dblWidth), CInt(1000 * dblHeight))

                                End Select

                                ' The attribute name here is "Invertlevel", matched exactly. Its
                                ' value is stored in uroven_hrany, the same column the weir crest
                                ' level uses.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "Invertlevel")
                                If strVal.Length > 0 Then
                                    drNew("uroven_hrany") = CDbl(StringToNumber(strVal))
                                End If

                                strVal = GetElementAttributeValue(nodeList.Item(i), "DischargeCoeff")
                                If strVal.Length > 0 Then
                                    drNew("vypocet_hodnota") = CDbl(StringToNumber(strVal))
                                End If

                                objOV.SubType = 1
                                objOV.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(0)))
                                objOV.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geom.Vertexes(geom.Vertexes.Count - 1)))

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableOtvor.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadOrificeTable", er, "")
        End Try
    End Sub

#End Region


#Region "import catchment table from xml"

    ''' <summary>
    ''' Catchments become polygon features in povodi. Persons, area and drainage system come from
    ''' the row itself. The node connection, the kf value and the parameter set are applied later by
    ''' UpdateCatchmentData, matched on the id set here.
    ''' </summary>
    Private Sub LoadCatchmentTable(ByVal root As XmlNode, ByRef sTablePovodi As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objCM As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTablePovodi.Features.Count
                    Dim iType As Integer = -1

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                            objCM = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objCM.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objCM.sellaTiaID = strVal
                            Else
                                objCM.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTablePovodi.FeatureAdd(objCM)

                            If Not objCM Is Nothing Then
                                drNew = objCM.DataRow

                                ' Persons are read only when PEsNo is present and is not exactly
                                ' the text "0", so "00" or "0.0" count as set.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "PEsNo")
                                If strVal.Length > 0 Then
                                    If Not strVal.Equals("0") Then
                                        strVal = GetElementAttributeValue(nodeList.Item(i), "Persons")
                                        If strVal.Length > 0 Then
                                            drNew("obyvatel") = CDbl(StringToNumber(strVal))
                                        End If
                                    End If
                                End If

                                ' Area and Area_C are stored as read, while _Area is divided by
                                ' 10000, so 25000 becomes 2.5. When none of the three is present,
                                ' plocha is not written.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "Area")
                                If strVal.Length > 0 Then
                                    drNew("plocha") = CDbl(StringToNumber(strVal))
                                Else
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "Area_C")
                                    If strVal.Length > 0 Then
                                        drNew("plocha") = CDbl(StringToNumber(strVal))
                                    Else
                                        strVal = GetElementAttributeValue(nodeList.Item(i), "_Area")
                                        If strVal.Length > 0 Then
                                            drNew("plocha") = CDbl(StringToNumber(strVal)) / 10000
                                        End If
                                    End If
                                End If

                                iType = -1
                                strVal = GetElementAttributeValue(nodeList.Item(i), "NetTypeNo")
                                If strVal.Length > 0 Then
                                    iType = CInt(strVal)
                                    If iType < 1 Then iType = -1
                                    If iType > 3 Then iType = -1
                                End If
                                drNew("c_system_odvodneni") = iType

                                objCM.SubType = -1

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTablePovodi.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadCatchmentTable", er, "")
        End Try
    End Sub

#End Region


#Region "import load allocation table from xml"

    ''' <summary>
    ''' Creates point features in uzlovy_vtok for rows with a geometry, each with SubType 1 and
    ''' c_kategorie 1. WaterLoad goes to q_konst, with 0 when it is missing.
    ''' </summary>
    Private Sub LoadLoadAllocationTable(ByVal root As XmlNode, ByRef sTableUzlovyVtok As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Dim nodeList As System.Xml.XmlNodeList
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                nodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then
                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim i As Integer
                    Dim geom As IGraphicObject
                    Dim styleO As IGraphicObjectStyle
                    Dim objNI As IFeature
                    Dim strVal As String
                    Dim drNew As DataRow
                    Dim iUEID As Integer = sTableUzlovyVtok.Features.Count

                    unEdService.ProgressValue(iChange)
                    For i = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        geom = GetGeometryObjectFromXMLNode(nodeList.Item(i))
                        If Not geom Is Nothing Then
                            styleO = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                            objNI = objFactory.GetNewFeature(geom, iUEID, (iUEID + 1).ToString)
                            objNI.Style = styleO

                            '--- set MU ID
                            strVal = GetElementAttributeValue(nodeList.Item(i), "MUID")
                            If strVal.Length > 0 Then
                                objNI.sellaTiaID = strVal
                            Else
                                objNI.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If

                            sTableUzlovyVtok.FeatureAdd(objNI)

                            If Not objNI Is Nothing Then
                                drNew = objNI.DataRow

                                objNI.SubType = 1
                                drNew("c_kategorie") = 1

                                strVal = GetElementAttributeValue(nodeList.Item(i), "WaterLoad")
                                If strVal.Length > 0 Then
                                    drNew("q_konst") = CDbl(StringToNumber(strVal))
                                Else
                                    drNew("q_konst") = 0
                                End If

                                ' The MOUSENodeID text is used directly as the k_uzel id, without
                                ' a spatial lookup. Without it, ToConnection is not assigned here.
                                strVal = GetElementAttributeValue(nodeList.Item(i), "MOUSENodeID")
                                If strVal.Length > 0 Then
                                    objNI.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", strVal)
                                End If

                                drNew("DATUM") = Now

                                strVal = GetElementAttributeValue(nodeList.Item(i), "Description")
                                If strVal.Length > 0 Then
                                    drNew("poznamka") = strVal
                                End If

                                If Not sOptionalAttributes Is Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each sOA As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        strVal = GetElementAttributeValue(nodeList.Item(i), sOA.Key)
                                        If sTableUzlovyVtok.DataTable.Columns.Contains(sOA.Key) Then
                                            If strVal.Length > 0 Then
                                                If sOA.Value.DataType Is GetType(String) Then
                                                    drNew(sOA.Key) = strVal.Trim
                                                Else
                                                    drNew(sOA.Key) = Convert.ChangeType(StringToNumber(strVal), sOA.Value.DataType)
                                                End If
                                            Else
                                                drNew(sOA.Key) = sOA.Value.DefaultValue
                                            End If
                                        End If
                                    Next sOA
                                End If

                                iUEID = iUEID + 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch er As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:LoadLoadAllocationTable", er, "")
        End Try
    End Sub

#End Region


#Region "read hydrological model type from project table"

    ''' <summary>
    ''' Reads RunoffModelTypeNo from the project group; the result selects which msm_HMod group
    ''' supplies impervious values. Only a group with exactly one R row is read, so zero or several
    ''' rows, or a missing attribute, keep model 1. This routine has no handler of its own, so
    ''' non-numeric text throws into the import routine's handler and ends the whole import.
    ''' </summary>
    Private Function GetHydrologicalModelFromProjectTable(ByVal root As XmlNode) As Integer
        Dim iModel As Integer = 1
        Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
        If Not xmlNodeD Is Nothing Then
            Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
            If Not nodeList Is Nothing AndAlso nodeList.Count = 1 Then
                Dim strVal As String = GetElementAttributeValue(nodeList.Item(0), "RunoffModelTypeNo")
                If strVal.Length > 0 Then iModel = CInt(strVal)
            End If
        End If
        Return iModel
    End Function

#End Region


#Region "catchment connection, impervious areas and parameter set dictionaries"

    ''' <summary>
    ''' Maps catchment id to node id from msm_CatchCon; rows need both attributes. A catchment
    ''' listed twice makes Add throw, and the map returned keeps only the rows read before it.
    ''' </summary>
    Private Function GetCatchmentConnectionDictionary(ByVal root As XmlNode) As Dictionary(Of String, String)
        Dim CatchmentConnectionDictionary As New Dictionary(Of String, String)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strCatchID As String = String.Empty
                    Dim strNodeID As String = String.Empty

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "CatchID")
                        If strVal.Length > 0 Then
                            strCatchID = strVal

                            strVal = GetElementAttributeValue(nodeList.Item(i), "NodeID")
                            If strVal.Length > 0 Then
                                strNodeID = strVal

                                CatchmentConnectionDictionary.Add(strCatchID, strNodeID)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetCatchmentConnectionDictionary", ex, "")
        End Try
        Return CatchmentConnectionDictionary
    End Function
    ''' <summary>
    ''' Maps catchment id to the value later stored in kf, reading the attribute that fits the
    ''' model. Model 1 divides ImpArea by 100, so 45 gives 0.45. Model 2 adds AISteep and AIFlat and
    ''' divides by 100, so 20 and 15 give 0.35. Model 3 divides C1Area by 100, and models 4 and 10
    ''' store C2Area and RunoffCoef as read. Every row with a CatchID gets an entry, 0 when nothing
    ''' was read.
    ''' </summary>
    Private Function GetCatchmentImperviousAreaDictionary(ByVal root As XmlNode, ByVal RunoffModel As Integer) As Dictionary(Of String, Double)
        Dim CatchmentImperviousAreaDictionary As New Dictionary(Of String, Double)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strCatchID As String = String.Empty
                    Dim dblImpArea As Double = 0
                    Dim dblImpArea2 As Double = 0


                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "CatchID")
                        If strVal.Length > 0 Then
                            strCatchID = strVal
                            ' Both values are reset for each row, so a missing attribute gives 0
                            ' rather than the previous catchment's value.
                            dblImpArea = 0
                            dblImpArea2 = 0

                            Select Case RunoffModel
                                Case 1
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "ImpArea")
                                    If strVal.Length > 0 Then
                                        dblImpArea = CDbl(StringToNumber(strVal))
                                        dblImpArea = dblImpArea / 100
                                    End If
                                Case 2
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "AISteep")
                                    If strVal.Length > 0 Then
                                        dblImpArea = CDbl(StringToNumber(strVal))
                                    End If
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "AIFlat")
                                    If strVal.Length > 0 Then
                                        dblImpArea2 = CDbl(StringToNumber(strVal))
                                    End If
                                    ' The division is skipped only when both parts are 0, where
                                    ' the result would be 0 anyway.
                                    If dblImpArea <> 0 OrElse dblImpArea2 <> 0 Then
                                        dblImpArea = (dblImpArea + dblImpArea2) / 100
                                    End If
                                Case 3
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "C1Area")
                                    If strVal.Length > 0 Then
                                        dblImpArea = CDbl(StringToNumber(strVal))
                                        dblImpArea = dblImpArea / 100
                                    End If
                                Case 4
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "C2Area")
                                    If strVal.Length > 0 Then
                                        dblImpArea = CDbl(StringToNumber(strVal))
                                    End If
                                Case 10
                                    strVal = GetElementAttributeValue(nodeList.Item(i), "RunoffCoef")
                                    If strVal.Length > 0 Then
                                        dblImpArea = CDbl(StringToNumber(strVal))
                                    End If
                            End Select
                            ' A CatchID that repeats makes Add throw, so the map returned holds
                            ' only the rows read before it.
                            CatchmentImperviousAreaDictionary.Add(strCatchID, dblImpArea)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetCatchmentImperviousAreaDictionary", ex, "")
        End Try
        Return CatchmentImperviousAreaDictionary
    End Function
    ''' <summary>
    ''' Maps catchment id to ParAID from msm_HModA, the only group that calls this routine. Rows
    ''' without a ParAID add nothing, and a duplicate CatchID throws and truncates the map.
    ''' </summary>
    Private Function GetCatchmentParameterSetDictionary(ByVal root As XmlNode) As Dictionary(Of String, String)
        Dim CatchmentParameterSetDictionary As New Dictionary(Of String, String)
        Try
            Dim xmlNodeD As XmlNode = root.SelectSingleNode("Rows")
            If Not xmlNodeD Is Nothing Then
                Dim nodeList As System.Xml.XmlNodeList = xmlNodeD.SelectNodes("R")
                If Not nodeList Is Nothing AndAlso nodeList.Count > 0 Then

                    Dim iMax As Integer = nodeList.Count - 1
                    Dim iChange As Integer = 0
                    Dim strVal As String = String.Empty
                    Dim strCatchID As String = String.Empty
                    Dim strParAID As String = String.Empty

                    unEdService.ProgressValue(iChange)
                    For i As Integer = 0 To iMax

                        If Not CInt(100 * i / (iMax + 1)) = iChange Then
                            iChange = CInt(100 * i / (iMax + 1))
                            unEdService.ProgressValue(iChange)
                        End If

                        strVal = GetElementAttributeValue(nodeList.Item(i), "CatchID")
                        If strVal.Length > 0 Then
                            strCatchID = strVal

                            strVal = GetElementAttributeValue(nodeList.Item(i), "ParAID")
                            If strVal.Length > 0 Then
                                strParAID = strVal

                                CatchmentParameterSetDictionary.Add(strCatchID, strParAID)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetCatchmentParameterSetDictionary", ex, "")
        End Try
        Return CatchmentParameterSetDictionary
    End Function

#End Region

#Region "get geometry and attributes from xml node"

    ''' <summary>
    ''' Reads the SHAPE attribute as base64-encoded WKB. A node with no attributes, or an empty or
    ''' missing SHAPE, yields Nothing, and every loader skips such a row.
    ''' </summary>
    Private Function GetGeometryObjectFromXMLNode(ByVal root As XmlNode) As IGraphicObject
        Dim geom As IGraphicObject = Nothing
        Try
            If Not root Is Nothing Then
                If root.Attributes.Count > 0 Then
                    Dim strVal As String = GetElementAttributeValue(root, "SHAPE")
                    If strVal.Length > 0 Then geom = GetGraphicObjectFromWKBString(strVal)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetGeometryObjectFromXMLNode", ex, "")
        End Try
        Return geom
    End Function
    ''' <summary>
    ''' Decodes the base64 text to bytes and reads the geometry type starting at offset 1, just past
    ''' the byte-order byte that WKB puts first. Points, line strings with at least two points and
    ''' polygons with at least three points become graphic objects. Other geometry types, or too few
    ''' points, return Nothing. Invalid base64 throws FormatException, which is logged here, and
    ''' Nothing is returned.
    ''' </summary>
    Private Function GetGraphicObjectFromWKBString(ByVal strBinary As String) As IGraphicObject

        Dim geom As IGraphicObject = Nothing
        Try
            Dim iGeomType As Integer
            Dim pts As List(Of unEdPoint) = Nothing
            Dim bWKB() As Byte = Convert.FromBase64String(strBinary)

            '--- geometry type
            Dim iBuffer As Integer = 1
            iGeomType = GetIntegerFromByteArray(iBuffer, bWKB)

            Select Case iGeomType

                ' A point becomes a one-element point list wrapped as a POINT graphic object,
                ' which node and load-allocation features expect.
                Case sellaTia.Common.enumWKBGeometry.WKBPoint

                    Dim pt As unEdPoint = GetWKBPointFromByteArray(bWKB)
                    If Not pt Is Nothing Then
                        pts = New List(Of unEdPoint)
                        pts.Add(pt)
                        geom = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, pts)
                    End If

                Case sellaTia.Common.enumWKBGeometry.WKBLineString

                    pts = GetWKBLineStringFromByteArray(bWKB)
                    If Not pts Is Nothing AndAlso pts.Count > 1 Then
                        geom = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, pts)
                    End If

                Case sellaTia.Common.enumWKBGeometry.WKBPolygon

                    pts = GetWKBPolygonFromByteArray(bWKB)
                    If Not pts Is Nothing AndAlso pts.Count > 2 Then
                        geom = objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, pts)
                    End If

            End Select

        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:GetGraphicObjectFromWKBString", ex, "")
        End Try
        Return geom
    End Function

#End Region


#Region "update of other enable features after import"

    ''' <summary>
    ''' Runs once after all groups. Nothing at all happens unless both the connection map and the
    ''' impervious map exist, so without msm_CatchCon no kf or ParAID values are written either.
    ''' Only features with ENABLED true are visited, including catchments that were already in the
    ''' table, and each is matched on its sellaTiaID.
    ''' </summary>
    Private Sub UpdateCatchmentData(ByRef sTablePovodi As IFeatureTable, ByRef CatchmentConnectionDictionary As Dictionary(Of String, String), ByRef CatchmentImperviousAreaDictionary As Dictionary(Of String, Double), ByRef CatchmentParameterSetDictionary As Dictionary(Of String, String))
        Try
            If Not sTablePovodi Is Nothing AndAlso Not CatchmentConnectionDictionary Is Nothing AndAlso Not CatchmentImperviousAreaDictionary Is Nothing Then

                Dim fts As List(Of IFeature) = sTablePovodi.SelectFeatures("ENABLED=True")
                If Not fts Is Nothing AndAlso fts.Count > 0 Then

                    Dim iMax As Integer = fts.Count - 1

                    '--- catchment connection with manholes
                    If Not CatchmentConnectionDictionary Is Nothing AndAlso CatchmentConnectionDictionary.Count > 0 Then
                        For i As Integer = 0 To iMax
                            If CatchmentConnectionDictionary.ContainsKey(fts(i).sellaTiaID) Then
                                ' The target is the node id text from msm_CatchCon, used as given
                                ' without checking it against k_uzel.
                                fts(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", CatchmentConnectionDictionary.Item(fts(i).sellaTiaID))
                            End If
                        Next
                    End If

                    '--- impervious area and parameter set
                    If Not CatchmentImperviousAreaDictionary Is Nothing AndAlso CatchmentImperviousAreaDictionary.Count > 0 Then
                        For i As Integer = 0 To iMax
                            If CatchmentImperviousAreaDictionary.ContainsKey(fts(i).sellaTiaID) Then
                                ' kf gets the map value, for example 0.45 for an ImpArea of 45
                                ' under model 1, or 0 when that catchment's row had no value.
                                fts(i).DataRow("kf") = CatchmentImperviousAreaDictionary.Item(fts(i).sellaTiaID)
                            End If
                        Next
                    End If
                    ' ParAID is written only when the povodi table has a column of that name, so a
                    ' table without it silently keeps no parameter sets.
                    If Not CatchmentParameterSetDictionary Is Nothing AndAlso CatchmentParameterSetDictionary.Count > 0 AndAlso sTablePovodi.DataTable.Columns.Contains("ParAID") Then
                        For i As Integer = 0 To iMax
                            If CatchmentParameterSetDictionary.ContainsKey(fts(i).sellaTiaID) Then
                                fts(i).DataRow("ParAID") = CatchmentParameterSetDictionary.Item(fts(i).sellaTiaID)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:UpdateCatchmentData", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' For every enabled feature in the given table, an end whose connection is not valid is
    ''' resolved again from its first or last vertex through GetNodeID. Links read before the node
    ''' group therefore get connected once all nodes exist. Valid connections, including ones set
    ''' during loading, are left unchanged.
    ''' </summary>
    Private Sub UpdateLineFeatureConnection(ByRef sTableLine As IFeatureTable, ByRef sTableUzel As IFeatureTable)
        Try
            If Not sTableLine Is Nothing Then
                Dim fts As List(Of IFeature) = sTableLine.SelectFeatures("ENABLED=True")
                If Not fts Is Nothing AndAlso fts.Count > 0 Then
                    Dim iMax As Integer = fts.Count - 1
                    Dim ft As IFeature = Nothing
                    Dim geo As IGraphicObject = Nothing
                    For i As Integer = 0 To iMax
                        ft = fts.Item(i)
                        geo = ft.GraphicObject
                        ' geo.Vertexes(0) is the start vertex and the last index is the end
                        ' vertex, matching the order the loaders used when they first assigned
                        ' FromConnection and ToConnection.
                        If Not ft.FromConnection.IsValid Then ft.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geo.Vertexes(0)))
                        If Not ft.ToConnection.IsValid Then ft.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, geo.Vertexes(geo.Vertexes.Count - 1)))
                    Next i
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMikeUrbanSimpleXML:UpdateLineFeatureConnection", ex, "")
        End Try
    End Sub

#End Region

End Module
