' Imports a project geodatabase stored in an Access .mdb file into the program's feature and code
' tables. OpenMUPFile opens an OleDb connection and stops silently unless GetGeoDbVersion reads a
' version. It then reads the Manning unit setting and fills code domains, structured curve data,
' materials and profiles, then the node, link, pump, weir, orifice, catchment and load-allocation
' features, and writes the tables back. Order matters: nodes rename structured geometry rows, and
' link-like features look up their end nodes among nodes already imported. Each loader reads whole
' source tables through GetDataTable, reports progress, and updates a row matched by key or
' inserts one; optional user columns come from an XML structure file.
Option Explicit On
Option Strict On
Imports sellaTia.TypeLib

''' <summary>
''' As a Module, its procedures are shared and need no instance. The only field is boolIsManningM,
''' so material import reads whatever value the most recent CheckEnvironmentalVariablesConfig call
''' left there. Most procedures wrap their body in Try/Catch and hand errors to GlobalWriteError. A
''' failure therefore ends the current procedure and logs it, and the caller carries on with its
''' next step instead of the error propagating.
''' </summary>
Module unEdImportMUP

#Region "Import *.mdb a *.xml ze systému Mike Urban to produktové databáze unEd"

''' <summary>
''' Set only by CheckEnvironmentalVariablesConfig, which resets it to False for each imported
''' database and sets it to True when that database reports Manning M.
''' </summary>
Private boolIsManningM As Boolean = False

    ''' <summary>
    ''' otevření databáze projektu MIKE URBAN a import jejích objektů
    ''' </summary>
    ''' <param name="pszFilename">plný název souboru</param>
    Public Sub OpenMUPFile(ByVal pszFilename As String)
        ' Declared before the Try so the Finally block can see it. It stays Nothing when no
        ' connection is obtained, and the Finally test then skips closing.
        Dim AccessDbConnection As System.Data.OleDb.OleDbConnection = Nothing
        ' One optional-attribute dictionary per target table, in argument order: st_CpData for
        ' k_uzel, st_CpDataCP for k_usek, st_CpDataKS for k_cerpadlo, st_CpDataOK for k_preliv,
        ' st_CpDataOT for k_otvor, st_CpDataPV for povodi and st_CpDataUV for uzlovy_vtok. They
        ' start as Nothing and are created only when the structure file lists columns for that
        ' table. Every loader treats Nothing or an empty dictionary as no optional columns to
        ' copy.
        Dim st_CpData As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataCP As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataKS As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataOK As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataOT As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataPV As Dictionary(Of String, DataColumn) = Nothing
        Dim st_CpDataUV As Dictionary(Of String, DataColumn) = Nothing
        Try
            ' Read first and independently of the database. A missing or rejected structure file
            ' leaves the dictionaries Nothing, and the import goes on without optional columns.
            LoadOptionalAttributesStructureFile(st_CpData, st_CpDataCP, st_CpDataKS, st_CpDataOK, st_CpDataOT, st_CpDataPV, st_CpDataUV)
            AccessDbConnection = unEdImportObvebex4.GetOleDBConnection(pszFilename)
            If AccessDbConnection IsNot Nothing Then
                Dim GeoDbVersion As String = GetGeoDbVersion(AccessDbConnection)
                ' An empty string means neither version source yielded a version, or reading them
                ' failed. The whole import is then skipped without any message, and the Finally
                ' block still closes the connection.
                If GeoDbVersion.Length > 0 Then
                    ' Must run before LoadMaterialTable, because that loader converts Manning
                    ' values according to the flag set here. This call has no Try of its own, so
                    ' an error here lands in the Catch below and stops the import before any table
                    ' is touched.
                    CheckEnvironmentalVariablesConfig(AccessDbConnection)
                    Dim sTableCP As IFeatureTable = Nothing
                    Dim sTableMaterial As IFeatureTable = Nothing
                    Dim sTableProfil As IFeatureTable = Nothing
                    Dim sTableProfilType As IFeatureTable = Nothing
                    Dim sTableUzel As IFeatureTable = Nothing
                    Dim sTableUsek As IFeatureTable = Nothing
                    Dim sTableCS As IFeatureTable = Nothing
                    Dim sTableOK As IFeatureTable = Nothing
                    Dim sTableOtvor As IFeatureTable = Nothing
                    Dim sTablePovodi As IFeatureTable = Nothing
                    Dim sTableUzlovyVtok As IFeatureTable = Nothing

                    ' Domain tables are filled only if unEdService already has them. Each one is
                    ' fetched, passed ByRef to its loader, and stored back under the same key, so
                    ' whatever reference the loader leaves in the variable is what the service
                    ' keeps.
                    If unEdService.Tables.ContainsKey("msCStatus") Then
                        Dim sTable_msCStatus As IFeatureTable = unEdService.Table("msCStatus")
                        LoadDomainTable_msCStatus(AccessDbConnection, sTable_msCStatus)
                        unEdService.Table("msCStatus") = sTable_msCStatus
                    End If
                    If unEdService.Tables.ContainsKey("msCLoadType") Then
                        Dim sTable_msCLoadType As IFeatureTable = unEdService.Table("msCLoadType")
                        LoadDomainTable_msCLoadType(AccessDbConnection, sTable_msCLoadType)
                        unEdService.Table("msCLoadType") = sTable_msCLoadType
                    End If
                    ' msm_HParA and msm_PasReg are read as plain source tables keyed by MUID and
                    ' LinkID. msCStatus and msCLoadType, by contrast, take their code lists from
                    ' XML definitions stored in gdb_items.
                    If unEdService.Tables.ContainsKey("msm_HParA") Then
                        Dim sTable_msm_HParA As IFeatureTable = unEdService.Table("msm_HParA")
                        LoadDomainTable_msm_HParA(AccessDbConnection, sTable_msm_HParA)
                        unEdService.Table("msm_HParA") = sTable_msm_HParA
                    End If
                    If unEdService.Tables.ContainsKey("msm_PasReg") Then
                        Dim sTable_msm_PasReg As IFeatureTable = unEdService.Table("msm_PasReg")
                        LoadDomainTable_msm_PasReg(AccessDbConnection, sTable_msm_PasReg)
                        unEdService.Table("msm_PasReg") = sTable_msm_PasReg
                    End If

                    ' Unlike the domain tables, these are fetched without a ContainsKey check.
                    ' c_data (sTableCP) receives the structured curve and geometry data and,
                    ' unlike the others, is not stored back at the end of this method.
                    sTableCP = unEdService.Table("c_data")
                    sTableMaterial = unEdService.Table("c_material")
                    sTableProfil = unEdService.Table("c_profil_nazev")
                    sTableProfilType = unEdService.Table("c_profil_typ")
                    sTableUzel = unEdService.Table("k_uzel")
                    sTableUsek = unEdService.Table("k_usek")
                    sTableCS = unEdService.Table("k_cerpadlo")
                    sTableOK = unEdService.Table("k_preliv")
                    sTableOtvor = unEdService.Table("k_otvor")
                    sTablePovodi = unEdService.Table("povodi")
                    sTableUzlovyVtok = unEdService.Table("uzlovy_vtok")
                    ' Filled by LoadArcGISFeatures. Each GetTableGDB_GeomColumns lookup below
                    ' searches it by source table name, and a result whose TableName is Nothing or
                    ' empty makes that feature class be skipped.
                    Dim arcGIS_Fields As New List(Of GDB_GeomColumns)
                    unEdImportArcGIS.LoadArcGISFeatures(AccessDbConnection, arcGIS_Fields)

                    ' Structured data goes first, because LoadNodeTable later renames geometry
                    ' rows (typ 1) created here so they carry node IDs. StructDataAlreadyExists
                    ' keeps a second import from duplicating rows with the same name and type.
                    LoadStructDataTable_TabData(AccessDbConnection, sTableCP)
                    LoadStructDataTable_Patterns(AccessDbConnection, sTableCP)

                    ' Materials and profiles come before links and orifices. Those may add a user
                    ' profile type 0 and zero-sized placeholder profiles when a referenced
                    ' cross-section is missing; LoadProfileTable inserts real ones first, with
                    ' sizes and shapes, when ms_CRS has them.
                    LoadMaterialTable(AccessDbConnection, sTableMaterial)
                    LoadProfileTable(AccessDbConnection, sTableProfil, sTableProfilType)

                    ' Nodes are imported before every feature that connects to nodes. Links,
                    ' pumps, weirs and orifices find their end nodes by searching the node table
                    ' near their first and last vertices.
                    Dim g As GDB_GeomColumns = GetTableGDB_GeomColumns(arcGIS_Fields, "msm_Node")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))
                        LoadNodeTable(AccessDbConnection, g, sTableUzel, sTableCP, st_CpData)
                    End If
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "msm_Link")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))
                        LoadLinkTable(AccessDbConnection, g, sTableUsek, sTableUzel, sTableProfil, sTableProfilType, sTableMaterial, st_CpDataCP)
                    End If
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "msm_Pump")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pumps_table"))
                        LoadPumpTable(AccessDbConnection, g, sTableCS, sTableUzel, st_CpDataKS)
                    End If
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "msm_Weir")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_weir_table"))
                        LoadWeirTable(AccessDbConnection, g, sTableOK, sTableUzel, st_CpDataOK)
                    End If
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "msm_Orifice")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_orifice_table"))
                        LoadOrificeTable(AccessDbConnection, g, sTableOtvor, sTableUzel, sTableProfil, sTableProfilType, st_CpDataOT)
                    End If
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "ms_Catchment")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"))
                        LoadCatchmentTable(AccessDbConnection, g, sTablePovodi, sTableUzel, st_CpDataPV)
                    End If
                    ' Catchments and load allocations connect to nodes by the node ID text stored
                    ' in their source rows, not by a geometry search.
                    g = GetTableGDB_GeomColumns(arcGIS_Fields, "ms_LALoadAlloc")
                    If g.TableName IsNot Nothing AndAlso g.TableName.Length > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_node_inflow_table"))
                        LoadLoadAllocationTable(AccessDbConnection, g, sTableUzlovyVtok, st_CpDataUV)
                    End If

                    ' Write-back of every feature and code table except c_data. It is reached only
                    ' when no exception occurred earlier, since any exception jumps straight to
                    ' the Catch.
                    unEdService.Table("c_material") = sTableMaterial
                    unEdService.Table("c_profil_typ") = sTableProfilType
                    unEdService.Table("c_profil_nazev") = sTableProfil
                    unEdService.Table("k_uzel") = sTableUzel
                    unEdService.Table("k_usek") = sTableUsek
                    unEdService.Table("k_cerpadlo") = sTableCS
                    unEdService.Table("k_preliv") = sTableOK
                    unEdService.Table("k_otvor") = sTableOtvor
                    unEdService.Table("povodi") = sTablePovodi
                    unEdService.Table("uzlovy_vtok") = sTableUzlovyVtok
                End If
            End If
        Catch ex As Exception
            ' Any exception escaping a step ends the import here, even though most loaders catch
            ' their own. Remaining loaders and the write-back are then skipped, and the error is
            ' logged under this method's name.
            GlobalWriteError("unEdImportMUP:OpenMUPFile", ex, "")
        Finally
            ' Runs on success, on failure and on the early skip, so the .mdb file is not left
            ' open.
            If AccessDbConnection IsNot Nothing Then
                AccessDbConnection.Close()
                AccessDbConnection.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads a project XML file and returns the full path of its active .mdb database: the
    ''' directory of strFileName joined with the text of the ActiveDatabase element under the root.
    ''' For a project D:\work\net.xml whose ActiveDatabase is net.mdb, the result is
    ''' D:\work\net.mdb. It returns Nothing when the file does not exist, when the root name is
    ''' wrong or the element is missing (both show an error box), and when loading throws, which is
    ''' logged.
    ''' </summary>
    Private Function OpenMupFileReturnMdbName(ByVal strFileName As String) As String
        Dim strReturn As String = Nothing
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xml_doc As New Xml.XmlDocument
                xml_doc.Load(strFileName)
                Dim xml_root As Xml.XmlNode = xml_doc.DocumentElement
                xml_root = xml_doc.DocumentElement
                ' String.Equals with two strings is ordinal and case-sensitive, so the root
                ' element name must match exactly.
                If Not String.Equals(xml_root.Name, "MikeUrban_Project") Then
                    Windows.Forms.MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_MU_project"), strFileName, vbNewLine), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Else
                    Dim x_node As Xml.XmlNode = xml_root.SelectSingleNode("ActiveDatabase")
                    If x_node IsNot Nothing Then
                        ' The InnerText is appended after the project folder and a backslash, so a
                        ' relative name such as net.mdb resolves beside the project file.
                        strReturn = My.Computer.FileSystem.GetFileInfo(strFileName).DirectoryName & "\" & x_node.InnerText
                    Else
                        Windows.Forms.MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_MU_database"), strFileName, vbNewLine), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:OpenMupFileReturnMdbName", ex, "")
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Reads the msCStatus coded-value domain from gdb_items and merges it into sTable_msCStatus.
    ''' The definition column holds an XML document whose root must be GPCodedValueDomain2, and
    ''' every child of its CodedValues element supplies a Code and a Name. For a child with Code 3
    ''' and Name Planned, an existing row with code_value 3 has its code_name replaced, and a
    ''' missing one is inserted. Errors are logged and end the merge.
    ''' </summary>
    Private Sub LoadDomainTable_msCStatus(ByVal dbCon As OleDb.OleDbConnection, ByRef sTable_msCStatus As IFeatureTable)
        Try
            ' The whole gdb_items table is read and filtered in memory. Only the first row named
            ' msCStatus is used, and a DBNull definition skips the domain.
            Dim pdTable_gdb_items As DataTable = GetDataTable(dbCon, "SELECT name, definition FROM gdb_items")
            If pdTable_gdb_items.Rows.Count > 0 Then
                Dim pDr() As DataRow = pdTable_gdb_items.Select("name='msCStatus'")
                If pDr.Length > 0 AndAlso Not TypeOf pDr(0).Item("definition") Is DBNull Then
                    Dim str_definition As String = CType(pDr(0).Item("definition"), String)
                    Dim x_doc As New Xml.XmlDocument
                    x_doc.LoadXml(str_definition)
                    Dim x_root As Xml.XmlNode = x_doc.DocumentElement
                    If String.Equals(x_root.Name, "GPCodedValueDomain2") Then
                        Dim x_CodedValues As Xml.XmlNode = x_root.SelectSingleNode("CodedValues")
                        If x_CodedValues IsNot Nothing AndAlso x_CodedValues.HasChildNodes Then
                            ' Reused for every child; GetCodedValueElement overwrites both through
                            ' ByRef on each call.
                            Dim code_value As Integer = 0
                            Dim code_name As String = String.Empty
                            For i As Integer = 0 To x_CodedValues.ChildNodes.Count - 1
                                GetCodedValueElement(x_CodedValues.ChildNodes.Item(i), code_value, code_name)
                                ' -1 is the marker for a missing Code, so a child with Code -1 or
                                ' an empty Name is skipped. A real code of -1 therefore cannot be
                                ' imported.
                                If code_value <> -1 AndAlso code_name.Length > 0 Then
                                    ' The code is formatted as an integer into a numeric filter
                                    ' such as code_value=3, so no quoting is needed. Only the
                                    ' first matching row is updated.
                                    pDr = sTable_msCStatus.DataTable.Select(String.Format("code_value={0}", code_value))
                                    If pDr.Length > 0 Then
                                        UpdateDomainCodeName(pDr(0), code_name)
                                    Else
                                        InsertDomainCodeName(sTable_msCStatus, code_value, code_name)
                                    End If
                                End If
                            Next i
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadDomainTable_msCStatus", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same algorithm as LoadDomainTable_msCStatus, applied to the msCLoadType domain and its
    ''' target table. A change to how coded values are parsed or merged has to be made in both
    ''' procedures.
    ''' </summary>
    Private Sub LoadDomainTable_msCLoadType(ByVal dbCon As OleDb.OleDbConnection, ByRef sTable_msCLoadType As IFeatureTable)
        Try
            Dim pdTable_gdb_items As DataTable = GetDataTable(dbCon, "SELECT name, definition FROM gdb_items")
            If pdTable_gdb_items.Rows.Count > 0 Then
                Dim pDr() As DataRow = pdTable_gdb_items.Select("name='msCLoadType'")
                If pDr.Length > 0 AndAlso Not TypeOf pDr(0).Item("definition") Is DBNull Then
                    Dim str_definition As String = CType(pDr(0).Item("definition"), String)
                    Dim x_doc As New Xml.XmlDocument
                    x_doc.LoadXml(str_definition)
                    Dim x_root As Xml.XmlNode = x_doc.DocumentElement
                    If String.Equals(x_root.Name, "GPCodedValueDomain2") Then
                        Dim x_CodedValues As Xml.XmlNode = x_root.SelectSingleNode("CodedValues")
                        If x_CodedValues IsNot Nothing AndAlso x_CodedValues.HasChildNodes Then
                            Dim code_value As Integer = 0
                            Dim code_name As String = String.Empty
                            For i As Integer = 0 To x_CodedValues.ChildNodes.Count - 1
                                GetCodedValueElement(x_CodedValues.ChildNodes.Item(i), code_value, code_name)
                                If code_value <> -1 AndAlso code_name.Length > 0 Then
                                    pDr = sTable_msCLoadType.DataTable.Select(String.Format("code_value={0}", code_value))
                                    If pDr.Length > 0 Then
                                        UpdateDomainCodeName(pDr(0), code_name)
                                    Else
                                        InsertDomainCodeName(sTable_msCLoadType, code_value, code_name)
                                    End If
                                End If
                            Next i
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadDomainTable_msCLoadType", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a row from the domain table's own schema, sets the code and the name, and adds it
    ''' only after both are set; the other columns keep their DataTable defaults. A failure such as
    ''' a constraint violation on Add is logged and the row is dropped.
    ''' </summary>
    Private Sub InsertDomainCodeName(ByRef sTable_Domain As IFeatureTable, ByVal code_value As Integer, ByVal code_name As String)
        Try
            Dim pNewRow As DataRow = sTable_Domain.DataTable.NewRow
            pNewRow.Item("code_value") = code_value
            UpdateDomainCodeName(pNewRow, code_name)
            sTable_Domain.DataTable.Rows.Add(pNewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewHParA", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the update and insert paths, so the name column is written in one place; the row
    ''' is changed in place.
    ''' </summary>
    Private Sub UpdateDomainCodeName(ByRef row As DataRow, ByVal code_name As String)
        row.Item("code_name") = code_name
    End Sub

    ''' <summary>
    ''' Reads the Code and Name child elements of one coded-value XML node. A missing or empty Code
    ''' yields -1, and a missing or empty Name yields an empty string; callers use either to skip
    ''' the entry. A non-empty Code is converted with CType, so text that is not an integer raises
    ''' an exception, which is logged here.
    ''' </summary>
    Private Sub GetCodedValueElement(ByVal root As Xml.XmlNode, ByRef code_value As Integer, ByRef code_name As String)
        Try
            Dim pNode As Xml.XmlNode
            pNode = root.SelectSingleNode("Code")
            If pNode IsNot Nothing AndAlso pNode.InnerText.Length > 0 Then
                code_value = CType(pNode.InnerText, Integer)
            Else
                code_value = -1
            End If
            pNode = root.SelectSingleNode("Name")
            If pNode IsNot Nothing AndAlso pNode.InnerText.Length > 0 Then
                code_name = pNode.InnerText
            Else
                code_name = String.Empty
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:GetCodedValueElement", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Merges the hydrological parameter rows of msm_HParA, read in OBJECTID order, into the target
    ''' table by MUID; rows with a null or empty MUID are skipped. Null source values are replaced
    ''' by fixed defaults: RedFactor 1.0, InitLoss 0.006, ConcTime 7, TAMethodNo 1, TACurveID empty
    ''' and TACoeff 1.0. An existing row has all six values overwritten; otherwise InsertNewHParA
    ''' adds one.
    ''' </summary>
    Private Sub LoadDomainTable_msm_HParA(ByVal dbCon As OleDb.OleDbConnection, ByRef sTable_msm_HParA As IFeatureTable)
        Try
            Dim pdTable_msm_HParA As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_HParA order by OBJECTID")
            If pdTable_msm_HParA.Rows.Count > 0 Then
                Dim pDr() As DataRow
                Dim MUID As String
                Dim RedFactor As Double          'redukční součinitel
                Dim InitLoss As Double           'počáteční ztráta výpočtové plochy
                Dim ConcTime As Integer          'koncentrační čas
                Dim TAMethodNo As Integer        'typ způsobu stanovení redukce drah
                Dim TACurveID As String
                Dim TACoeff As Double            'koeficient způsobu stanovení redukce drah
                Dim i, i_max As Integer
                i_max = pdTable_msm_HParA.Rows.Count - 1
                Dim i_percentage As Integer = 0
                unEdService.ProgressValue(i_percentage)
                For i = 0 To i_max
                    ' Progress is an integer percentage of processed rows, reported only when it
                    ' changes, so a table of any size causes at most about one hundred calls. With
                    ' 400 rows, row 1 gives 0.25, which CInt rounds to 0, so no call is made; row
                    ' 3 gives 0.75, rounds to 1, and is reported. The table loops that follow
                    ' repeat this pattern.
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    If Not TypeOf pdTable_msm_HParA.Rows(i).Item("MUID") Is DBNull AndAlso pdTable_msm_HParA.Rows(i).Item("MUID").ToString.Length > 0 Then
                        MUID = pdTable_msm_HParA.Rows(i).Item("MUID").ToString
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("RedFactor") Is DBNull Then
                            RedFactor = CType(pdTable_msm_HParA.Rows(i).Item("RedFactor"), Double)
                        Else
                            RedFactor = 1.0R
                        End If
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("InitLoss") Is DBNull Then
                            InitLoss = CType(pdTable_msm_HParA.Rows(i).Item("InitLoss"), Double)
                        Else
                            InitLoss = 0.006R
                        End If
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("ConcTime") Is DBNull Then
                            ' CType from a Double to Integer rounds halves to the even neighbour,
                            ' so a ConcTime of 6.5 becomes 6 and 7.5 becomes 8.
                            ConcTime = CType(pdTable_msm_HParA.Rows(i).Item("ConcTime"), Integer)
                        Else
                            ConcTime = 7
                        End If
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("TAMethodNo") Is DBNull Then
                            TAMethodNo = CType(pdTable_msm_HParA.Rows(i).Item("TAMethodNo"), Integer)
                        Else
                            TAMethodNo = 1
                        End If
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("TACurveID") Is DBNull Then
                            TACurveID = CType(pdTable_msm_HParA.Rows(i).Item("TACurveID"), String)
                        Else
                            TACurveID = String.Empty
                        End If
                        If Not TypeOf pdTable_msm_HParA.Rows(i).Item("TACoeff") Is DBNull Then
                            TACoeff = CType(pdTable_msm_HParA.Rows(i).Item("TACoeff"), Double)
                        Else
                            TACoeff = 1.0R
                        End If

                        ' Single quotes in the key are doubled for the DataTable filter, so MUID
                        ' A'1 becomes the filter MUID='A''1'. Only the first match is updated.
                        pDr = sTable_msm_HParA.DataTable.Select(String.Format("MUID='{0}'", MUID.Replace("'", "''")))
                        If pDr.Length > 0 Then
                            UpdateHParA(pDr(0), RedFactor, InitLoss, ConcTime, TAMethodNo, TACurveID, TACoeff)
                        Else
                            InsertNewHParA(sTable_msm_HParA, MUID, RedFactor, InitLoss, ConcTime, TAMethodNo, TACurveID, TACoeff)
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadDomainTable_msm_HParA", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a row from the target table's schema, sets its MUID, fills the six parameters
    ''' through UpdateHParA, and adds it. An error, for example a duplicate key, is logged and no
    ''' row is added.
    ''' </summary>
    Friend Sub InsertNewHParA(ByRef sTable_msm_HParA As IFeatureTable, ByVal MUID As String, ByVal RedFactor As Double, ByVal InitLoss As Double, ByVal ConcTime As Integer, ByVal TAMethodNo As Integer, ByVal TACurveID As String, ByVal TACoeff As Double)
        Try
            Dim pNewRow As DataRow = sTable_msm_HParA.DataTable.NewRow
            pNewRow.Item("MUID") = MUID
            UpdateHParA(pNewRow, RedFactor, InitLoss, ConcTime, TAMethodNo, TACurveID, TACoeff)
            sTable_msm_HParA.DataTable.Rows.Add(pNewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewHParA", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes all six parameters, so callers must pass values that are already defaulted. TACurveID
    ''' is stored as an empty string, not DBNull, when absent.
    ''' </summary>
    Friend Sub UpdateHParA(ByRef row As DataRow, ByVal RedFactor As Double, ByVal InitLoss As Double, ByVal ConcTime As Integer, ByVal TAMethodNo As Integer, ByVal TACurveID As String, ByVal TACoeff As Double)
        row.Item("RedFactor") = RedFactor
        row.Item("InitLoss") = InitLoss
        row.Item("ConcTime") = ConcTime
        row.Item("TAMethodNo") = TAMethodNo
        row.Item("TACurveID") = TACurveID
        row.Item("TACoeff") = TACoeff
    End Sub

    ''' <summary>
    ''' Merges msm_PasReg rows, read in OBJECTID order, into the target table by LinkID; rows with a
    ''' null or empty LinkID are skipped. For each remaining row, TypeNo is translated and
    ''' FunctionID, ControlNodeAID and ControlNodeBID are copied. A null source value is written as
    ''' DBNull, so an existing row loses a value the source no longer has. A matching row is edited
    ''' in place; a new row is added only after all its columns are set.
    ''' </summary>
    Private Sub LoadDomainTable_msm_PasReg(ByVal dbCon As OleDb.OleDbConnection, ByRef sTable_msm_PasReg As IFeatureTable)
        Try
            Dim pdTable_msm_PasReg As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_PasReg order by OBJECTID")
            If pdTable_msm_PasReg.Rows.Count > 0 Then
                Dim boolIsNewRow As Boolean = False
                Dim pDr() As DataRow
                Dim pRow As DataRow
                Dim LinkID As String
                Dim TypeNo As Integer = -1
                Dim FunctionID As String
                Dim ControlNodeAID As String
                Dim ControlNodeBID As String
                Dim i, i_max As Integer
                i_max = pdTable_msm_PasReg.Rows.Count - 1
                Dim i_percentage As Integer = 0
                unEdService.ProgressValue(i_percentage)
                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    If Not TypeOf pdTable_msm_PasReg.Rows(i).Item("LinkID") Is DBNull AndAlso pdTable_msm_PasReg.Rows(i).Item("LinkID").ToString.Length > 0 Then
                        LinkID = pdTable_msm_PasReg.Rows(i).Item("LinkID").ToString
                        ' Only the first row with this LinkID is updated. A second source row with
                        ' the same LinkID updates that same row again, so the last one wins.
                        pDr = sTable_msm_PasReg.DataTable.Select(String.Format("LinkID='{0}'", LinkID))
                        If pDr.Length > 0 Then
                            pRow = pDr(0)
                            boolIsNewRow = False
                        Else
                            pRow = sTable_msm_PasReg.DataTable.NewRow
                            pRow.Item("LinkID") = LinkID
                            boolIsNewRow = True
                        End If

                        If Not TypeOf pdTable_msm_PasReg.Rows(i).Item("TypeNo") Is DBNull Then
                            TypeNo = CType(pdTable_msm_PasReg.Rows(i).Item("TypeNo"), Integer)
                        Else
                            TypeNo = -1
                        End If
                        ' Source TypeNo 1 becomes 3 and 2 stays 2. Any other value, including the
                        ' -1 used for a null source, is stored unchanged, so 4 stays 4.
                        Select Case TypeNo
                            Case 1
                                TypeNo = 3
                            Case 2
                                TypeNo = 2
                        End Select
                        pRow.Item("TypeNo") = TypeNo
                        If Not TypeOf pdTable_msm_PasReg.Rows(i).Item("FunctionID") Is DBNull Then
                            FunctionID = CType(pdTable_msm_PasReg.Rows(i).Item("FunctionID"), String)
                            pRow.Item("FunctionID") = FunctionID
                        Else
                            pRow.Item("FunctionID") = DBNull.Value
                        End If
                        If Not TypeOf pdTable_msm_PasReg.Rows(i).Item("ControlNodeAID") Is DBNull Then
                            ControlNodeAID = CType(pdTable_msm_PasReg.Rows(i).Item("ControlNodeAID"), String)
                            pRow.Item("ControlNodeAID") = ControlNodeAID
                        Else
                            pRow.Item("ControlNodeAID") = DBNull.Value
                        End If
                        If Not TypeOf pdTable_msm_PasReg.Rows(i).Item("ControlNodeBID") Is DBNull Then
                            ControlNodeBID = CType(pdTable_msm_PasReg.Rows(i).Item("ControlNodeBID"), String)
                            pRow.Item("ControlNodeBID") = ControlNodeBID
                        Else
                            pRow.Item("ControlNodeBID") = DBNull.Value
                        End If
                        If boolIsNewRow Then
                            sTable_msm_PasReg.DataTable.Rows.Add(pRow)
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadDomainTable_msm_PasReg", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports msm_Node as point features into k_uzel. Each row whose geometry cell holds bytes
    ''' becomes one feature: the bytes are decoded to a graphic object, the feature is created and
    ''' added to the table, and the attributes are then written into its DataRow. Node type, invert
    ''' and ground level, diameter, network type, description and optional user columns are mapped.
    ''' A node whose TypeNo is 2 or 4 also renames its structured geometry row to the node's ID.
    ''' </summary>
    Private Sub LoadNodeTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableUzel As IFeatureTable, ByRef sTableStructData As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            ' A geometry column of any type other than point means nothing is imported, and the
            ' procedure returns normally.
            If g.ShapeType = esriGeometryType.esriGeometryPoint Then
                Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_Node")
                If pdTable.Rows.Count > 0 Then
                    Dim i_max As Integer = pdTable.Rows.Count - 1
                    ' Numbering continues after the features already in the table. With 10
                    ' existing nodes, the first new one is created with index 10 and text 11, and
                    ' the next with 11 and 12.
                    Dim i_FeatureCount As Integer = sTableUzel.Features.Count
                    Dim i_percentage As Integer = 0
                    Dim i_subtype As Integer = -1
                    Dim i As Integer
                    Dim pDr() As DataRow = Nothing
                    unEdService.ProgressValue(i_percentage)
                    For i = 0 To i_max
                        If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                            i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                            unEdService.ProgressValue(i_percentage)
                        End If

                        ' Rows whose geometry is DBNull or any non-byte value are skipped and do
                        ' not advance the feature counter.
                        If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                            Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                            Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                            Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                            f.Style = st
                            If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                                f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                            Else
                                ' The fallback ID is built from the source row index i,
                                ' zero-padded to four digits: row 7 gives MU0007, and row 12345
                                ' gives MU12345. Because i counts source rows, not imported
                                ' features, skipped rows leave gaps.
                                f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If
                            ' The feature is added before its attributes are set; the later writes
                            ' go through f.DataRow.
                            sTableUzel.FeatureAdd(f)
                            If f IsNot Nothing Then
                                Dim r As DataRow = f.DataRow
                                ' A missing invert level is stored as -2, and a missing ground
                                ' level as 0.
                                If Not TypeOf pdTable.Rows(i).Item("InvertLevel") Is DBNull Then
                                    r.Item("dno") = pdTable.Rows(i).Item("InvertLevel")
                                Else
                                    r.Item("dno") = -2
                                End If
                                If Not TypeOf pdTable.Rows(i).Item("GroundLevel") Is DBNull Then
                                    r.Item("teren") = pdTable.Rows(i).Item("GroundLevel")
                                Else
                                    r.Item("teren") = 0
                                End If
                                ' TypeNo 2 or 4 gives SubType 210 and c_tvar 2. Any other value
                                ' gives SubType 100 times TypeNo, with c_tvar 1 only for TypeNo 1,
                                ' so TypeNo 3 gives 300 and c_tvar 2. A null TypeNo is treated
                                ' like type 1, with SubType 100.
                                If Not TypeOf pdTable.Rows(i).Item("TypeNo") Is DBNull Then
                                    Dim TypeNo As Integer = CType(pdTable.Rows(i).Item("TypeNo"), Integer)
                                    If TypeNo = 2 OrElse TypeNo = 4 Then
                                        ' c_prim_2 - bod s daty - vždy z tabulky msm_Node
                                        f.SubType = 210
                                        r.Item("c_tvar") = 2
                                        If Not TypeOf pdTable.Rows(i).Item("GeometryID") Is DBNull Then
                                            ' Looks for the structured geometry row (typ 1) whose
                                            ' name equals the trimmed GeometryID;
                                            ' LoadStructDataTable_TabData loaded these rows
                                            ' earlier.
                                            pDr = sTableStructData.DataTable.Select(String.Format("nazev='{0}' and typ=1", pdTable.Rows(i).Item("GeometryID").ToString.Trim))
                                            ' The row is renamed only on exactly one match. After
                                            ' the rename, the row no longer carries the
                                            ' GeometryID, so a second node naming the same
                                            ' geometry finds nothing and leaves the row with the
                                            ' first node's ID.
                                            If pDr IsNot Nothing AndAlso pDr.Length = 1 Then
                                                ' 070623: tahle struktura hodnot se nedá umístit přímo na objekt - nutná aktualizace linku
                                                pDr(0).Item("nazev") = f.sellaTiaID
                                            End If
                                        End If
                                    Else
                                        f.SubType = 100 * TypeNo
                                        If TypeNo = 1 Then
                                            r.Item("c_tvar") = 1
                                        Else
                                            r.Item("c_tvar") = 2
                                        End If
                                    End If
                                Else
                                    f.SubType = 100
                                    r.Item("c_tvar") = 1
                                End If
                                ' The single diameter fills both width and length; a missing
                                ' diameter gives 1 for both.
                                If Not TypeOf pdTable.Rows(i).Item("Diameter") Is DBNull Then
                                    r.Item("sirka") = pdTable.Rows(i).Item("Diameter")
                                    r.Item("delka") = pdTable.Rows(i).Item("Diameter")
                                Else
                                    r.Item("sirka") = 1
                                    r.Item("delka") = 1
                                End If
                                ' NetTypeNo is kept only inside 1 to 3: 2 stays 2, while 0, 5 or a
                                ' null value all become -1. The link, pump, weir, orifice and
                                ' catchment loaders repeat this clamp.
                                Dim i_network As Integer = -1
                                If Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                    i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                    If i_network < 1 Then i_network = -1
                                    If i_network > 3 Then i_network = -1
                                End If
                                r.Item("c_system_odvodneni") = i_network

                                r.Item("DATUM") = System.DateTime.Now
                                ' DBNull.ToString gives an empty string, so a null Description
                                ' stores an empty remark. A source table without a Description
                                ' column throws and ends the loader through its Catch.
                                r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                                'nactiVolitelneAtributy
                                If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    ' Copies each optional column that exists both in the target
                                    ' table and in the source row. String columns receive trimmed
                                    ' text, with DBNull becoming an empty string. Other types take
                                    ' the source value; when that is DBNull, they take the
                                    ' column's DefaultValue from the structure file, which is
                                    ' itself DBNull when no default was given. Keys missing on
                                    ' either side are ignored.
                                    For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        If sTableUzel.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                            If pair.Value.DataType Is GetType(String) Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                            Else
                                                If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                    r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                                Else
                                                    r.Item(pair.Key) = pair.Value.DefaultValue
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                                ' Advanced only for features actually created, which keeps the
                                ' indexes contiguous.
                                i_FeatureCount += 1
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            ' An exception in any row ends the loop. Nodes added before it stay in the table, and
            ' the caller continues with the next feature class.
            GlobalWriteError("unEdImportMUP:LoadNodeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports msm_Link rows as line features into k_usek. For each row with decodable geometry, it
    ''' sets the material and translates TypeNo into a profile type with width, height and a
    ''' generated profile name. It then copies levels, slope and length, clamps the network type,
    ''' connects the feature to the nodes found at its first and last vertex, and copies optional
    ''' user columns. Cross-section links (TypeNo 2) also make sure a profile type 0 and a profile
    ''' row named after CrsID exist.
    ''' </summary>
    Private Sub LoadLinkTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableUsek As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable, ByRef sTableMaterial As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_Link")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_FeatureCount As Integer = sTableUsek.Features.Count
                Dim i_percentage As Integer = 0
                Dim i_subtype As Integer = -1
                Dim i As Integer
                unEdService.ProgressValue(i_percentage)
                Dim i_TypeNo As Integer

                ' přiřazování parametrů pro link prostřednictvím proměnných
                Dim d01, d02 As Double
                Dim m01 As Byte()                                   ' Byte pole pro uložení ve formě WKB
                Dim r01 As String                                   ' reference na object c_profil
                Dim i_network As Integer = -1

                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        ' A decoding result of Nothing skips the row without advancing the
                        ' counter.
                        If geo Is Nothing Then Continue For
                        Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                        Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                        f.Style = st
                        If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                            f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                        Else
                            f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                        End If
                        sTableUsek.FeatureAdd(f)
                        If f IsNot Nothing Then
                            Dim r As DataRow = f.DataRow
                            ' The trimmed material ID is stored as text, and a null leaves the
                            ' column at its default. The value is not checked against the material
                            ' table.
                            If Not TypeOf pdTable.Rows(i).Item("MaterialID") Is DBNull Then
                                r.Item("c_material") = pdTable.Rows(i).Item("MaterialID").ToString.Trim
                            End If
                            i_TypeNo = -1
                            If Not TypeOf pdTable.Rows(i).Item("TypeNo") Is DBNull Then
                                i_TypeNo = CType(pdTable.Rows(i).Item("TypeNo"), Integer)
                            End If
                            ' Each case maps the source shape to a profile type. A null TypeNo
                            ' sets profile type -1, while shape 6, whose case is empty, and
                            ' unlisted values leave the profile columns untouched.
                            Select Case i_TypeNo
                                Case -1
                                    r.Item("c_profil_typ") = -1
                                ' Circular: width and height both equal the diameter, and the name
                                ' is DN followed by 1000 times the diameter rounded with CInt, so
                                ' 0.3 gives DN300. A null diameter gives 0 and DN0.
                                Case 1
                                    d01 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Diameter") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Diameter"), Double)
                                    End If
                                    r.Item("c_profil_typ") = 1
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d01
                                    r.Item("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * d01))
                                ' Cross-section: the sizes come from an existing profile named
                                ' CrsID, through ProfileAlreadyExists' ByRef outputs. If none
                                ' exists, a profile with width and height 0 and no shape is
                                ' inserted, and the link gets 0 for both. A null CrsID uses an
                                ' empty name.
                                Case 2
                                    ' přímo převzatý profily - Cross Section
                                    If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                                        InsertNewProfileType(sTableProfilType, 0, "uživatelský")
                                    End If
                                    d01 = 0R
                                    d02 = 0R
                                    m01 = New Byte() {}
                                    r01 = String.Empty
                                    If Not TypeOf pdTable.Rows(i).Item("CrsID") Is DBNull Then
                                        r01 = pdTable.Rows(i).Item("CrsID").ToString.Trim
                                    End If
                                    If Not ProfileAlreadyExists(sTableProfil, r01, d01, d02) Then
                                        InsertNewProfile(sTableProfil, r01, r01, d01, d02, m01)
                                    End If
                                    r.Item("c_profil_typ") = 0
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d02
                                    r.Item("c_profil_nazev") = r01
                                ' Rectangular: stored as profile type 4 with the name OBD followed
                                ' by width/height times 1000, so 1.2 by 0.8 gives OBD1200/800.
                                Case 3
                                    d01 = 0R
                                    d02 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Width") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Width"), Double)
                                    End If
                                    If Not TypeOf pdTable.Rows(i).Item("Height") Is DBNull Then
                                        d02 = CType(pdTable.Rows(i).Item("Height"), Double)
                                    End If
                                    r.Item("c_profil_typ") = 4
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d02
                                    r.Item("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * d01), CInt(1000 * d02))
                                ' Stored as type 3 with a height of 1.268 times half the diameter.
                                ' A diameter of 1.0 gives height 0.634 and the name 1000/634.
                                Case 4
                                    d01 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Diameter") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Diameter"), Double)
                                    End If
                                    Dim d_height As Double = 1.268 * (d01 / 2)
                                    r.Item("c_profil_typ") = 3
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d_height
                                    r.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * d01), CInt(1000 * d_height))
                                ' Stored as type 2, with the diameter as height and two thirds of
                                ' it as width. A diameter of 0.9 gives width 0.6 and the name
                                ' 600/900.
                                Case 5
                                    d01 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Diameter") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Diameter"), Double)
                                    End If
                                    Dim d_width As Double = 2 / 3 * d01
                                    r.Item("c_profil_typ") = 2
                                    ' tady předpokládám šířku a výšku oválného kanálu v poměru 2:3
                                    r.Item("sirka") = d_width
                                    r.Item("vyska") = d01
                                    r.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * d_width), CInt(1000 * d01))
                                ' Shape 6 has no mapping, so such links keep the profile columns
                                ' at their defaults.
                                Case 6
                            End Select

                            If Not TypeOf pdTable.Rows(i).Item("UpLevel") Is DBNull Then
                                r.Item("vtok") = pdTable.Rows(i).Item("UpLevel")
                            End If
                            If Not TypeOf pdTable.Rows(i).Item("DwLevel") Is DBNull Then
                                r.Item("vytok") = pdTable.Rows(i).Item("DwLevel")
                            End If
                            If Not TypeOf pdTable.Rows(i).Item("Slope_C") Is DBNull Then
                                ' The source slope is multiplied by 10 before storing, so 0.5
                                ' becomes 5.
                                r.Item("sklon") = 10 * CType(pdTable.Rows(i).Item("Slope_C"), Double)
                            End If
                            ' délka úseku: Length, jinak Length_C, jinak SHAPE_Length (délka geometrie)
                            If pdTable.Columns.Contains("Length") AndAlso Not TypeOf pdTable.Rows(i).Item("Length") Is DBNull Then
                                r.Item("delka") = pdTable.Rows(i).Item("Length")
                            ElseIf pdTable.Columns.Contains("Length_C") AndAlso Not TypeOf pdTable.Rows(i).Item("Length_C") Is DBNull Then
                                r.Item("delka") = pdTable.Rows(i).Item("Length_C")
                            ElseIf pdTable.Columns.Contains("SHAPE_Length") AndAlso Not TypeOf pdTable.Rows(i).Item("SHAPE_Length") Is DBNull Then
                                r.Item("delka") = pdTable.Rows(i).Item("SHAPE_Length")
                            End If

                            i_network = -1
                            If Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                If i_network < 1 Then i_network = -1
                                If i_network > 3 Then i_network = -1
                            End If
                            r.Item("c_system_odvodneni") = i_network

                            ' Each end connects to the k_uzel feature that unEdService finds
                            ' within the geocoding snap tolerance of the first or last vertex. The
                            ' vertices are cast to unEdPoint, so the decoded geometry must hold
                            ' such points, and the nodes must already be in the table.
                            f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(0), unEdPoint)))
                            f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(geo.Vertexes.Count - 1), unEdPoint)))

                            r.Item("DATUM") = System.DateTime.Now
                            r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                            'nactiVolitelneAtributy
                            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                    If sTableUsek.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                        If pair.Value.DataType Is GetType(String) Then
                                            r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                        Else
                                            If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                            Else
                                                r.Item(pair.Key) = pair.Value.DefaultValue
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            i_FeatureCount += 1
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadLinkTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports msm_Pump rows into k_cerpadlo. The capacity type selects the calculation type and
    ''' subtype. Start and stop levels, duty point and capacity curve ID are copied when present.
    ''' The feature is connected to the nodes near its first and last vertex as a link is, and
    ''' network type, description and optional columns follow the same rules as for nodes.
    ''' </summary>
    Private Sub LoadPumpTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableCS As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_Pump")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_FeatureCount As Integer = sTableCS.Features.Count
                Dim i_percentage As Integer = 0
                Dim i_subtype As Integer = -1
                Dim i As Integer
                unEdService.ProgressValue(i_percentage)

                Dim i_network As Integer = -1

                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        If geo Is Nothing Then Continue For
                        ' Pumps, weirs and orifices take the same UsekObjekt style as links and
                        ' are connected to nodes at both geometry ends in the same way.
                        Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                        Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                        f.Style = st
                        If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                            f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                        Else
                            f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                        End If
                        sTableCS.FeatureAdd(f)
                        If f IsNot Nothing Then
                            Dim r As DataRow = f.DataRow

                            i_network = -1
                            If Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                If i_network < 1 Then i_network = -1
                                If i_network > 3 Then i_network = -1
                            End If
                            r.Item("c_system_odvodneni") = i_network

                            ' SubType stays -1 when CapTypeNo is null or not 1, 2 or 3. The
                            ' mapping is: 1 to calculation type 4 with SubType 1, 2 to type 3 with
                            ' SubType 2, and 3 to type 2 with SubType 1.
                            f.SubType = -1
                            If pdTable.Rows(i).Item("CapTypeNo").GetType IsNot GetType(DBNull) Then
                                Select Case CType(pdTable.Rows(i).Item("CapTypeNo"), Integer)
                                    Case 1
                                        ' c_prim_2 - závislost Q=F(H)
                                        r.Item("c_vypocet_typ") = 4
                                        f.SubType = 1
                                    Case 2
                                        ' c_prim_2 - závislost H=F(t)
                                        r.Item("c_vypocet_typ") = 3
                                        f.SubType = 2
                                    Case 3
                                        ' c_prim_2 - závislost Q=konst
                                        r.Item("c_vypocet_typ") = 2
                                        f.SubType = 1
                                End Select
                            End If
                            ' Null source levels, duty point or curve ID leave the target columns
                            ' at their defaults instead of overwriting them.
                            If pdTable.Rows(i).Item("StartLevel").GetType IsNot GetType(DBNull) Then
                                r.Item("zap_hladina") = pdTable.Rows(i).Item("StartLevel")
                            End If
                            If pdTable.Rows(i).Item("StopLevel").GetType IsNot GetType(DBNull) Then
                                r.Item("vyp_hladina") = pdTable.Rows(i).Item("StopLevel")
                            End If
                            If pdTable.Rows(i).Item("DutyPoint").GetType IsNot GetType(DBNull) Then
                                r.Item("q_konst") = pdTable.Rows(i).Item("DutyPoint")
                            End If
                            If pdTable.Rows(i).Item("QmaxSetID").GetType IsNot GetType(DBNull) Then
                                r.Item("c_qh_nazev") = pdTable.Rows(i).Item("QmaxSetID")
                            End If

                            f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(0), unEdPoint)))
                            f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(geo.Vertexes.Count - 1), unEdPoint)))

                            r.Item("DATUM") = System.DateTime.Now
                            r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                            'nactiVolitelneAtributy
                            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                    If sTableCS.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                        If pair.Value.DataType Is GetType(String) Then
                                            r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                        Else
                                            If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                            Else
                                                r.Item(pair.Key) = pair.Value.DefaultValue
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            i_FeatureCount += 1
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadPumpTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports msm_Weir rows into k_preliv with the same create, add and fill pattern as pumps.
    ''' TypeNo 6 selects profile type 3, and any other non-null value selects 2. MethodNo 1 and 2
    ''' map to calculation types 4 and 5, and anything else to -1. AngleNo 0 gives SubType 1, other
    ''' values 2, and null -1. Crest width, crest level and coefficient are copied when present.
    ''' </summary>
    Private Sub LoadWeirTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableOK As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_Weir")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_FeatureCount As Integer = sTableOK.Features.Count
                Dim i_percentage As Integer = 0
                Dim i_subtype As Integer = -1
                Dim i As Integer
                unEdService.ProgressValue(i_percentage)

                Dim i_network As Integer = -1

                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        If geo Is Nothing Then Continue For
                        Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                        Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                        f.Style = st
                        If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                            f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                        Else
                            f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                        End If
                        sTableOK.FeatureAdd(f)
                        If f IsNot Nothing Then
                            Dim r As DataRow = f.DataRow

                            i_network = -1
                            If Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                If i_network < 1 Then i_network = -1
                                If i_network > 3 Then i_network = -1
                            End If
                            r.Item("c_system_odvodneni") = i_network

                            If pdTable.Rows(i).Item("QHID").GetType IsNot GetType(DBNull) Then
                                r.Item("c_qh_nazev") = pdTable.Rows(i).Item("QHID")
                            End If
                            If pdTable.Rows(i).Item("TypeNo").GetType IsNot GetType(DBNull) Then
                                If CType(pdTable.Rows(i).Item("TypeNo"), Integer) = 6 Then
                                    r.Item("c_profil_typ") = 3
                                Else
                                    r.Item("c_profil_typ") = 2
                                End If
                            End If
                            If pdTable.Rows(i).Item("MethodNo").GetType IsNot GetType(DBNull) Then
                                Select Case CType(pdTable.Rows(i).Item("MethodNo"), Integer)
                                    Case 1
                                        r.Item("c_vypocet_typ") = 4
                                    Case 2
                                        r.Item("c_vypocet_typ") = 5
                                    Case Else
                                        r.Item("c_vypocet_typ") = -1
                                End Select
                            End If
                            f.SubType = -1
                            If pdTable.Rows(i).Item("AngleNo").GetType IsNot GetType(DBNull) Then
                                If CType(pdTable.Rows(i).Item("AngleNo"), Integer) = 0 Then
                                    f.SubType = 1
                                Else
                                    f.SubType = 2
                                End If
                            End If
                            ' A DataRow lookup by column name falls back to a case-insensitive
                            ' match, so Crestwidth and Crestlevel also find source columns spelled
                            ' with other capitalisation.
                            If pdTable.Rows(i).Item("Crestwidth").GetType IsNot GetType(DBNull) Then
                                r.Item("sirka") = pdTable.Rows(i).Item("Crestwidth")
                            End If
                            If pdTable.Rows(i).Item("Crestlevel").GetType IsNot GetType(DBNull) Then
                                r.Item("uroven_hrany") = pdTable.Rows(i).Item("Crestlevel")
                            End If
                            If pdTable.Rows(i).Item("Coeff").GetType IsNot GetType(DBNull) Then
                                r.Item("vypocet_hodnota") = pdTable.Rows(i).Item("Coeff")
                            End If
                            f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(0), unEdPoint)))
                            f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(geo.Vertexes.Count - 1), unEdPoint)))

                            r.Item("DATUM") = System.DateTime.Now
                            r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                            'nactiVolitelneAtributy
                            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                    If sTableOK.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                        If pair.Value.DataType Is GetType(String) Then
                                            r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                        Else
                                            If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                            Else
                                                r.Item(pair.Key) = pair.Value.DefaultValue
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            i_FeatureCount += 1
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadWeirTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports msm_Orifice rows into k_otvor. Profiles are mapped as for links, but only for TypeNo
    ''' 1 (circular), 2 (cross-section by CrsID) and 3 (rectangular). Invert level and discharge
    ''' coefficient are copied when not null, SubType is fixed, and both ends are connected to nodes
    ''' found near the end vertices.
    ''' </summary>
    Private Sub LoadOrificeTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableOtvor As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_Orifice")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_FeatureCount As Integer = sTableOtvor.Features.Count
                Dim i_percentage As Integer = 0
                Dim i_subtype As Integer = -1
                Dim i As Integer
                unEdService.ProgressValue(i_percentage)

                Dim i_network As Integer = -1
                Dim i_TypeNo As Integer = -1
                Dim d01, d02 As Double              'd01 - šířka, d02 - výška
                Dim m01 As Byte()                   ' Byte pole pro uložení ve formě WKB
                Dim r01 As String                   ' reference na profil

                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        If geo Is Nothing Then Continue For
                        Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                        Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                        f.Style = st
                        If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                            f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                        Else
                            f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                        End If
                        sTableOtvor.FeatureAdd(f)
                        If f IsNot Nothing Then
                            Dim r As DataRow = f.DataRow

                            i_network = -1
                            If Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                If i_network < 1 Then i_network = -1
                                If i_network > 3 Then i_network = -1
                            End If
                            r.Item("c_system_odvodneni") = i_network

                            ' CrsID is written first as the profile name and is then overwritten
                            ' by the name produced in cases 1 to 3. It therefore survives only for
                            ' other TypeNo values; a null TypeNo sets profile type -1 and keeps
                            ' CrsID.
                            If pdTable.Rows(i).Item("CrsID").GetType IsNot GetType(DBNull) Then
                                r.Item("c_profil_nazev") = pdTable.Rows(i).Item("CrsID")
                            End If
                            i_TypeNo = -1
                            If Not TypeOf pdTable.Rows(i).Item("TypeNo") Is DBNull Then
                                i_TypeNo = CType(pdTable.Rows(i).Item("TypeNo"), Integer)
                            End If
                            Select Case i_TypeNo
                                Case -1
                                    r.Item("c_profil_typ") = -1
                                Case 1                          ' kruhový profil
                                    d01 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Diameter") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Diameter"), Double)
                                    End If
                                    r.Item("c_profil_typ") = 1
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d01
                                    r.Item("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * d01))
                                ' Uses the same lookup-or-insert of profile type 0 and of a
                                ' zero-sized placeholder profile as the link loader.
                                Case 2                          ' Profil definován přímo
                                    If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                                        InsertNewProfileType(sTableProfilType, 0, "uživatelský")
                                    End If
                                    d01 = 0R
                                    d02 = 0R
                                    m01 = New Byte() {}
                                    r01 = String.Empty
                                    If Not TypeOf pdTable.Rows(i).Item("CrsID") Is DBNull Then
                                        r01 = pdTable.Rows(i).Item("CrsID").ToString.Trim
                                    End If
                                    If Not ProfileAlreadyExists(sTableProfil, r01, d01, d02) Then
                                        InsertNewProfile(sTableProfil, r01, r01, d01, d02, m01)
                                    End If
                                    r.Item("c_profil_typ") = 0
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d02
                                    r.Item("c_profil_nazev") = r01
                                Case 3                          ' obdélníkový profil
                                    d01 = 0R
                                    d02 = 0R
                                    If Not TypeOf pdTable.Rows(i).Item("Width") Is DBNull Then
                                        d01 = CType(pdTable.Rows(i).Item("Width"), Double)
                                    End If
                                    If Not TypeOf pdTable.Rows(i).Item("Height") Is DBNull Then
                                        d02 = CType(pdTable.Rows(i).Item("Height"), Double)
                                    End If
                                    r.Item("c_profil_typ") = 4
                                    r.Item("sirka") = d01
                                    r.Item("vyska") = d02
                                    r.Item("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * d01), CInt(1000 * d02))
                            End Select
                            If pdTable.Rows(i).Item("Invertlevel").GetType IsNot GetType(DBNull) Then
                                r.Item("uroven_hrany") = pdTable.Rows(i).Item("Invertlevel")
                            End If
                            If pdTable.Rows(i).Item("DischargeCoeff").GetType IsNot GetType(DBNull) Then
                                r.Item("vypocet_hodnota") = pdTable.Rows(i).Item("DischargeCoeff")
                            End If
                            ' v msm_Orifice se nepoužívají atributy pro určení typu objektu
                            f.SubType = 1
                            f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(0), unEdPoint)))
                            f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CType(geo.Vertexes(geo.Vertexes.Count - 1), unEdPoint)))

                            r.Item("DATUM") = System.DateTime.Now
                            r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                            'nactiVolitelneAtributy
                            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                    If sTableOtvor.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                        If pair.Value.DataType Is GetType(String) Then
                                            r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                        Else
                                            If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                            Else
                                                r.Item(pair.Key) = pair.Value.DefaultValue
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            i_FeatureCount += 1
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadOrificeTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports ms_Catchment polygons into povodi, joined with msm_CatchCon to find the connected
    ''' node. The runoff model chosen in msm_Project decides which hydrological table supplies the
    ''' kf coefficient and extra optional columns. Population, area and network type come from the
    ''' catchment row itself, and the node connection is made by node ID text rather than by
    ''' geometry.
    ''' </summary>
    Private Sub LoadCatchmentTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTablePovodi As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            ' A geometry column of any type other than polygon returns without importing.
            If g.ShapeType <> esriGeometryType.esriGeometryPolygon Then Exit Sub

            Dim runoffModelTypeNo As Integer = 1        ' 1 - Impervious Area, 2 - SWMM, 3 - Kinematic Wave, 4 - UH/Time-Area
            Dim pdTable_Model As DataTable = GetDataTable(dbCon, "select RunoffModelTypeNo from msm_Project")
            If pdTable_Model.Rows.Count > 0 Then
                ' Only the first project row is read, and without rows model 1 is assumed. A
                ' DBNull value there makes the CType throw, which ends the catchment import
                ' through the Catch.
                runoffModelTypeNo = CType(pdTable_Model.Rows(0).Item(0), Integer)
            End If
            ' The LEFT JOIN keeps catchments without a connection, with NodeID null. A catchment
            ' with several msm_CatchCon rows appears once per row; only the first of those rows
            ' is imported.
            Dim strSQL As String = "SELECT ms_Catchment.*, msm_CatchCon.TypeNo, msm_CatchCon.NodeID FROM ms_Catchment LEFT JOIN msm_CatchCon ON ms_Catchment.MUID = msm_CatchCon.CatchID"
            Dim pdTable As DataTable = GetDataTable(dbCon, strSQL)
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_FeatureCount As Integer = sTablePovodi.Features.Count
                Dim i_percentage As Integer = 0
                Dim i_subtype As Integer = -1
                Dim i As Integer
                Dim i_Persons_exists As Integer
                Dim tempDouble As Double = 0.0R
                ' Remembers imported catchment IDs. HashSet.Add returns False for an ID already
                ' seen, which rejects later join rows of the same catchment.
                Dim seenCatchIDs As New HashSet(Of String)
                unEdService.ProgressValue(i_percentage)

                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    ' The ID set is consulted only when the geometry cell holds bytes. A row with
                    ' a null MUID is always accepted, since such rows cannot be matched to one
                    ' another.
                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() AndAlso (TypeOf pdTable.Rows(i).Item("MUID") Is DBNull OrElse seenCatchIDs.Add(pdTable.Rows(i).Item("MUID").ToString.Trim)) Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        ' Rows whose bytes produce no geometry object are skipped.
                        If geo IsNot Nothing Then
                            Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                            Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                            f.Style = st
                            If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                                f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                            Else
                                f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                            End If
                            sTablePovodi.FeatureAdd(f)
                            If f IsNot Nothing Then
                                Dim r As DataRow = f.DataRow
                                ' Quotes are doubled for the SQL literals below, and If() turns a
                                ' Nothing ID into an empty string so Replace cannot fail.
                                Dim catchID As String = If(f.sellaTiaID, String.Empty).Replace("'", "''")

                                '--------------------------------------------------------------------------------------
                                '   hodnotu koeficientu kf
                                '   převezme z:
                                '       ImpArea msm_HModA (typ 1)
                                '       AISteep + AIFlat msm_HModB (typ 2)
                                '       C1Area msm_HModC (typ 3)
                                '       C2Area msm_HModC (typ 4)
                                '       RunoffCoef msm_HModUHM (typ 10)
                                '--------------------------------------------------------------------------------------
                                If runoffModelTypeNo = 1 Then
                                    ' Impervious area runoff model
                                    strSQL = String.Format("select ImpArea from msm_HModA where CatchID='{0}'", catchID)
                                ElseIf runoffModelTypeNo = 2 Then
                                    ' SWMM Runoff model
                                    strSQL = String.Format("select AISteep, AIFlat from msm_HModB where CatchID='{0}'", catchID)
                                ElseIf runoffModelTypeNo = 3 Then
                                    ' Kinematic runoff model
                                    strSQL = String.Format("select C1Area from msm_HModC where CatchID='{0}'", catchID)
                                ElseIf runoffModelTypeNo = 4 Then
                                    strSQL = String.Format("select C2Area from msm_HModC where CatchID='{0}'", catchID)
                                ElseIf runoffModelTypeNo = 10 Then
                                    strSQL = String.Format("select RunoffCoef from msm_HModUHM where CatchID='{0}'", catchID)
                                End If
                                pdTable_Model = GetDataTable(dbCon, strSQL)
                                ' kf is taken only when exactly one hydrological row matches; zero
                                ' or several rows leave kf at its default. Models 1 to 4 divide a
                                ' percentage by 100: an ImpArea of 45 gives 0.45, and for model 2
                                ' an AISteep of 20 with an AIFlat of 15 gives 0.35. Model 10
                                ' copies RunoffCoef unchanged, including DBNull.
                                If pdTable_Model.Rows.Count = 1 Then
                                    If runoffModelTypeNo = 1 Then
                                        If pdTable_Model.Rows(0).Item("ImpArea").GetType IsNot GetType(DBNull) Then
                                            tempDouble = Convert.ToDouble(pdTable_Model.Rows(0).Item("ImpArea"))
                                            r.Item("kf") = tempDouble / 100.0R
                                        End If
                                    ElseIf runoffModelTypeNo = 2 Then
                                        If pdTable_Model.Rows(0).Item("AISteep").GetType IsNot GetType(DBNull) AndAlso pdTable_Model.Rows(0).Item("AIFlat").GetType IsNot GetType(DBNull) Then
                                            ' Both parts must be non-null; if either is null, kf
                                            ' is not set at all rather than built from one part.
                                            tempDouble = Convert.ToDouble(pdTable_Model.Rows(0).Item("AISteep")) + Convert.ToDouble(pdTable_Model.Rows(0).Item("AIFlat"))
                                            r.Item("kf") = tempDouble / 100.0R
                                        End If
                                    ElseIf runoffModelTypeNo = 3 Then
                                        If pdTable_Model.Rows(0).Item("C1Area").GetType IsNot GetType(DBNull) Then
                                            tempDouble = Convert.ToDouble(pdTable_Model.Rows(0).Item("C1Area"))
                                            r.Item("kf") = tempDouble / 100.0R
                                        End If
                                    ElseIf runoffModelTypeNo = 4 Then
                                        If pdTable_Model.Rows(0).Item("C2Area").GetType IsNot GetType(DBNull) Then
                                            tempDouble = Convert.ToDouble(pdTable_Model.Rows(0).Item("C2Area"))
                                            r.Item("kf") = tempDouble / 100.0R
                                        End If
                                    ElseIf runoffModelTypeNo = 10 Then
                                        r.Item("kf") = pdTable_Model.Rows(0).Item("RunoffCoef")
                                    End If
                                End If

                                '--------------------------------------------------------------------------------------
                                '   volitelné atributy z tabulky hydrologického modelu
                                If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    ' Optional columns are first filled from the single matching
                                    ' hydrological row, selected with all its columns, and later
                                    ' again from the catchment row. A column present in both ends
                                    ' with the catchment row's value, and string columns are
                                    ' overwritten even when the catchment value is empty.
                                    If runoffModelTypeNo = 1 Then
                                        strSQL = String.Format("select * from msm_HModA where CatchID='{0}'", catchID)
                                    ElseIf runoffModelTypeNo = 2 Then
                                        strSQL = String.Format("select * from msm_HModB where CatchID='{0}'", catchID)
                                    ElseIf runoffModelTypeNo = 3 Then
                                        strSQL = String.Format("select * from msm_HModC where CatchID='{0}'", catchID)
                                    ElseIf runoffModelTypeNo = 4 Then
                                        strSQL = String.Format("select * from msm_HModC where CatchID='{0}'", catchID)
                                    ElseIf runoffModelTypeNo = 10 Then
                                        strSQL = String.Format("select * from msm_HModUHM where CatchID='{0}'", catchID)
                                    End If
                                    pdTable_Model = GetDataTable(dbCon, strSQL)
                                    If pdTable_Model.Rows.Count = 1 Then
                                        For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                            If sTablePovodi.DataTable.Columns.Contains(pair.Key) AndAlso pdTable_Model.Columns.Contains(pair.Key) Then
                                                If pair.Value.DataType Is GetType(String) Then
                                                    r.Item(pair.Key) = pdTable_Model.Rows(0).Item(pair.Key).ToString.Trim
                                                Else
                                                    If Not TypeOf pdTable_Model.Rows(0).Item(pair.Key) Is DBNull Then
                                                        r.Item(pair.Key) = pdTable_Model.Rows(0).Item(pair.Key)
                                                    Else
                                                        r.Item(pair.Key) = pair.Value.DefaultValue
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                '--------------------------------------------------------------------------------------
                                '   počet obyvatel
                                '   převezme z:
                                '       PEsNo ms_Catchment (0 - None)
                                '       Persons ms_Catchment
                                If pdTable.Columns.Contains("PEsNo") AndAlso pdTable.Rows(i).Item("PEsNo").GetType IsNot GetType(DBNull) Then
                                    i_Persons_exists = CType(pdTable.Rows(i).Item("PEsNo"), Integer)
                                    If i_Persons_exists <> 0 Then
                                        If Not TypeOf pdTable.Rows(i).Item("Persons") Is DBNull Then r.Item("obyvatel") = pdTable.Rows(i).Item("Persons")
                                    End If
                                End If

                                '--------------------------------------------------------------------------------------
                                '   plochu povodí
                                '   převezme z:
                                '       Area, jinak Area_C, jinak SHAPE_Area ms_Catchment
                                If pdTable.Columns.Contains("Area") AndAlso Not TypeOf pdTable.Rows(i).Item("Area") Is DBNull Then
                                    ' interními jednotkami je hektar
                                    r.Item("plocha") = CType(pdTable.Rows(i).Item("Area"), Double)
                                ElseIf pdTable.Columns.Contains("Area_C") AndAlso Not TypeOf pdTable.Rows(i).Item("Area_C") Is DBNull Then
                                    ' Area and Area_C are stored as they are, while the SHAPE_Area
                                    ' fallback is divided by 10000, so 25000 becomes 2.5.
                                    r.Item("plocha") = CType(pdTable.Rows(i).Item("Area_C"), Double)
                                ElseIf pdTable.Columns.Contains("SHAPE_Area") AndAlso Not TypeOf pdTable.Rows(i).Item("SHAPE_Area") Is DBNull Then
                                    ' m^2 -> ha
                                    r.Item("plocha") = CType(pdTable.Rows(i).Item("SHAPE_Area"), Double) / 10000
                                End If

                                Dim i_network As Integer = -1
                                If pdTable.Columns.Contains("NetTypeNo") AndAlso Not TypeOf pdTable.Rows(i).Item("NetTypeNo") Is DBNull Then
                                    i_network = CType(pdTable.Rows(i).Item("NetTypeNo"), Integer)
                                    If i_network < 1 Then i_network = -1
                                    If i_network > 3 Then i_network = -1
                                End If
                                r.Item("c_system_odvodneni") = i_network
                                ' Catchments get SubType -1 whatever the source values are.
                                f.SubType = -1

                                '--------------------------------------------------------------------------------------
                                '   napojení povodí na uzel z msm_CatchCon
                                If pdTable.Columns.Contains("NodeID") AndAlso Not TypeOf pdTable.Rows(i).Item("NodeID") Is DBNull Then
                                    If pdTable.Rows(i).Item("NodeID").ToString.Length > 0 Then
                                        f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", pdTable.Rows(i).Item("NodeID").ToString)
                                    End If
                                End If

                                r.Item("DATUM") = System.DateTime.Now
                                r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                                'nactiVolitelneAtributy
                                If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                    For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                        If sTablePovodi.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                            If pair.Value.DataType Is GetType(String) Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                            Else
                                                If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                    r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                                Else
                                                    r.Item(pair.Key) = pair.Value.DefaultValue
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                                i_FeatureCount += 1
                            End If
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadCatchmentTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports ms_LALoadAlloc points into uzlovy_vtok. Each feature gets its constant flow from
    ''' WaterLoad and a connection to the node named by MOUSENodeID. Its time-series name is reached
    ''' through two lookups: LoadCategoryNo to a row of msm_BBoundary, that row's MUID to a row of
    ''' msm_BItem, and that row's DPProfileID into c_ts_nazev. A geometry column of any type other
    ''' than point returns without importing.
    ''' </summary>
    Private Sub LoadLoadAllocationTable(ByVal dbCon As OleDb.OleDbConnection, ByVal g As GDB_GeomColumns, ByRef sTableUzlovyVtok As IFeatureTable, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            If g.ShapeType <> esriGeometryType.esriGeometryPoint Then Exit Sub
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_LALoadAlloc")
            If pdTable.Rows.Count > 0 Then
                ' Both lookup tables are read once for the whole import and filtered in memory for
                ' each feature.
                Dim pdTable_msm_BBoundary As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_BBoundary")
                Dim pdTable_msm_BItem As DataTable = GetDataTable(dbCon, "SELECT * FROM msm_BItem")
                Dim i_max As Integer = pdTable.Rows.Count - 1

                Dim i_percentage As Integer = 0

                ' Carried between rows, but reassigned before every use, so no value from a
                ' previous row reaches a lookup.
                Dim LoadCategoryNo As Integer = -1
                Dim i_FeatureCount As Integer = sTableUzlovyVtok.Features.Count
                Dim pDr() As DataRow = Nothing
                Dim BoundaryID As String = String.Empty

                unEdService.ProgressValue(i_percentage)
                Dim i As Integer
                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    ' Rows without a byte geometry are skipped without advancing the feature
                    ' counter.
                    If TypeOf pdTable.Rows(i).Item(g.FieldName) Is Byte() Then
                        Dim geo As IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(pdTable.Rows(i).Item(g.FieldName), Byte()))
                        Dim st As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                        Dim f As IFeature = objFactory.GetNewFeature(geo, i_FeatureCount, (i_FeatureCount + 1).ToString)
                        f.Style = st
                        If Not TypeOf pdTable.Rows(i).Item("MUID") Is DBNull Then
                            f.sellaTiaID = pdTable.Rows(i).Item("MUID").ToString.Trim
                        Else
                            f.sellaTiaID = "MU" & String.Format("{0:D4}", i)
                        End If
                        sTableUzlovyVtok.FeatureAdd(f)
                        If f IsNot Nothing Then
                            Dim r As DataRow = f.DataRow

                            ' Every imported load gets SubType 1 and category 1 whatever its
                            ' LoadCategoryNo; that number is used only for the time-series lookup.
                            f.SubType = 1
                            r.Item("c_kategorie") = 1
                            ' A null WaterLoad is stored as 0 rather than left at the column
                            ' default.
                            If Not TypeOf pdTable.Rows(i).Item("WaterLoad") Is DBNull Then
                                r.Item("q_konst") = pdTable.Rows(i).Item("WaterLoad")
                            Else
                                r.Item("q_konst") = 0
                            End If

                            ' A non-empty MOUSENodeID is used untrimmed as the k_uzel connection
                            ' target, without checking that such a node was imported.
                            If Not TypeOf pdTable.Rows(i).Item("MOUSENodeID") Is DBNull AndAlso pdTable.Rows(i).Item("MOUSENodeID").ToString.Length > 0 Then
                                ' připojím k uzlu
                                f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", pdTable.Rows(i).Item("MOUSENodeID").ToString)
                            End If

                            If Not TypeOf pdTable.Rows(i).Item("LoadCategoryNo") Is DBNull Then
                                LoadCategoryNo = Convert.ToInt32(pdTable.Rows(i).Item("LoadCategoryNo"))

                                ' Each step accepts only exactly one matching row; no match or
                                ' several matches leave c_ts_nazev unset. For example,
                                ' LoadCategoryNo 2 matching one boundary with MUID B1, which
                                ' matches one item with DPProfileID P1, stores P1.
                                pDr = pdTable_msm_BBoundary.Select(String.Format("LoadCategoryNo={0}", LoadCategoryNo))
                                If pDr IsNot Nothing AndAlso pDr.Length = 1 Then
                                    If Not TypeOf pDr(0).Item("MUID") Is DBNull Then
                                        BoundaryID = pDr(0).Item("MUID").ToString
                                        pDr = pdTable_msm_BItem.Select(String.Format("BoundaryID='{0}'", BoundaryID))
                                        If pDr IsNot Nothing AndAlso pDr.Length = 1 Then
                                            If Not TypeOf pDr(0).Item("DPProfileID") Is DBNull Then
                                                r.Item("c_ts_nazev") = pDr(0).Item("DPProfileID")
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            r.Item("DATUM") = System.DateTime.Now
                            r.Item("poznamka") = pdTable.Rows(i).Item("Description").ToString.Trim

                            'nactiVolitelneAtributy
                            If sOptionalAttributes IsNot Nothing AndAlso sOptionalAttributes.Count > 0 Then
                                For Each pair As KeyValuePair(Of String, DataColumn) In sOptionalAttributes
                                    If sTableUzlovyVtok.DataTable.Columns.Contains(pair.Key) AndAlso pdTable.Columns.Contains(pair.Key) Then
                                        If pair.Value.DataType Is GetType(String) Then
                                            r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key).ToString.Trim
                                        Else
                                            If Not TypeOf pdTable.Rows(i).Item(pair.Key) Is DBNull Then
                                                r.Item(pair.Key) = pdTable.Rows(i).Item(pair.Key)
                                            Else
                                                r.Item(pair.Key) = pair.Value.DefaultValue
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            i_FeatureCount += 1
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadLoadAllocationTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts the ms_Tab curve tables into rows of the structured data table. The first pass
    ''' collects the MUID, TypeNo and Description of each usable header row into three parallel
    ''' lists, so index i refers to the same table in all of them. The second pass reads ms_TabD
    ''' once and maps each TypeNo to a relation type. It then inserts the table's points, sorted by
    ''' Sqn, as a geometry row (relation 1) or a two-column curve row (relations 2 and 3).
    ''' </summary>
    Private Sub LoadStructDataTable_TabData(ByVal dbCon As OleDb.OleDbConnection, ByRef sTableStructData As IFeatureTable)
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_Tab")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_percentage As Integer = 0
                unEdService.ProgressValue(i_percentage)
                Dim TabID As New List(Of String)
                Dim TypeNo As New List(Of Integer)
                Dim Descriptions As New List(Of String)
                Dim i As Integer
                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    ' Header rows without an MUID or a TypeNo are dropped here and never reach the
                    ' second pass. A null Description is kept as an empty string so the lists stay
                    ' aligned.
                    If pdTable.Rows(i).Item("MUID").GetType IsNot GetType(DBNull) AndAlso pdTable.Rows(i).Item("MUID").ToString.Length > 0 AndAlso pdTable.Rows(i).Item("TypeNo").GetType IsNot GetType(DBNull) Then
                        TabID.Add(pdTable.Rows(i).Item("MUID").ToString)
                        TypeNo.Add(CType(pdTable.Rows(i).Item("TypeNo"), Integer))
                        If pdTable.Rows(i).Item("Description").GetType IsNot GetType(DBNull) Then
                            Descriptions.Add(pdTable.Rows(i).Item("Description").ToString)
                        Else
                            Descriptions.Add(String.Empty)
                        End If
                    End If
                Next i

                ' Data rows are read only when at least one header survived the first pass.
                If TabID.Count > 0 Then
                    Dim pdTable_TabData As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_TabD")
                    i_percentage = 0
                    unEdService.ProgressValue(i_percentage)
                    Dim Rs() As DataRow
                    Dim Relation As Integer
                    i_max = TabID.Count - 1
                    ' One instance is reused, with both fields overwritten before each insert. The
                    ' inserters receive it ByVal, so each gets a copy.
                    Dim structDR As New structDataRelation
                    For i = 0 To i_max
                        If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                            i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                            unEdService.ProgressValue(i_percentage)
                        End If
                        ' TypeNo 1, 4 and 6 map to relation 3, TypeNo 2 and 5 to relation 2, and
                        ' TypeNo 31 to relation 1. Any other value gives 0, and the table is
                        ' skipped.
                        Select Case TypeNo(i)
                            ' 1 - modelová křivka
                            Case 1
                                Relation = 3
                                ' 2 - křivka tvaru q = f(h)
                            Case 2
                                Relation = 2
                                ' 4 - časový průběh
                            Case 4
                                Relation = 3
                                ' 5 - křivka tvaru h = f(q)
                            Case 5
                                Relation = 2
                                ' 6 - koeficienty výpočtu přepadu
                            Case 6
                                Relation = 3
                                ' 31 - geometrie
                            Case 31
                                Relation = 1
                            Case Else
                                Relation = 0
                        End Select
                        ' Checked before the rows are read, so importing the same file again
                        ' leaves existing curves untouched instead of adding duplicates.
                        If Relation > 0 AndAlso Not StructDataAlreadyExists(sTableStructData, TabID(i), Relation) Then
                            Rs = pdTable_TabData.Select(String.Format("TabID='{0}'", TabID(i)), "Sqn")
                            ' At least two data rows are required; a table with a single point or
                            ' none is not imported.
                            If Rs.Length > 1 Then
                                structDR.TypeNo = Relation
                                structDR.Description = Descriptions(i)
                                If Relation = 1 Then
                                    InsertNewGeometryData(sTableStructData, TabID(i), structDR, Rs)
                                ElseIf Relation = 2 Or Relation = 3 Then
                                    InsertNewQHData(sTableStructData, TabID(i), structDR, Rs)
                                End If
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadStructDataTable_TabData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports ms_DPPattern profiles into the structured data table as relation 5. The first pass
    ''' collects each pattern's MUID and its DeltaT text into parallel lists. The second reads
    ''' ms_DPPatternD once and, for each pattern not yet present, inserts its Sqn-ordered rows with
    ''' the DeltaT text as the description. Patterns with fewer than two data rows are skipped.
    ''' </summary>
    Private Sub LoadStructDataTable_Patterns(ByVal dbCon As OleDb.OleDbConnection, ByRef sTableStructData As IFeatureTable)
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_DPPattern")
            If pdTable.Rows.Count > 0 Then
                Dim i_max As Integer = pdTable.Rows.Count - 1
                Dim i_percentage As Integer = 0
                unEdService.ProgressValue(i_percentage)
                Dim TabID As New List(Of String)
                Dim Times As New List(Of String)
                Dim i As Integer
                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    ' Patterns without an MUID are dropped here. A null DeltaT is kept as an empty
                    ' string so TabID and Times stay index-aligned, and an empty description is
                    ' then not stored.
                    If pdTable.Rows(i).Item("MUID").GetType IsNot GetType(DBNull) AndAlso pdTable.Rows(i).Item("MUID").ToString.Length > 0 Then
                        TabID.Add(pdTable.Rows(i).Item("MUID").ToString)
                        If pdTable.Rows(i).Item("DeltaT").GetType IsNot GetType(DBNull) Then
                            Times.Add(pdTable.Rows(i).Item("DeltaT").ToString)
                        Else
                            Times.Add(String.Empty)
                        End If
                    End If
                Next i


                If TabID.Count > 0 Then
                    Dim pdTable_PatternData As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_DPPatternD")
                    Dim Rs() As DataRow
                    ' Pattern rows always use relation 5, so the existence check and the stored
                    ' typ both use 5.
                    Const Relation As Integer = 5
                    i_max = TabID.Count - 1
                    i_percentage = 0
                    unEdService.ProgressValue(i_percentage)

                    Dim structDR As New structDataRelation
                    For i = 0 To i_max
                        If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                            i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                            unEdService.ProgressValue(i_percentage)
                        End If

                        If Not StructDataAlreadyExists(sTableStructData, TabID(i), Relation) Then
                            Rs = pdTable_PatternData.Select(String.Format("PatternID='{0}'", TabID(i)), "Sqn")
                            If Rs.Length > 1 Then
                                structDR.TypeNo = Relation
                                ' Jako popis jednoduše uložím DeltaT časový krok
                                structDR.Description = Times(i)
                                InsertNewPatternData(sTableStructData, TabID(i), structDR, Rs)
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadStructDataTable_Patterns", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the structured data table has a row with the given name and type. A failing
    ''' Select is logged and answered False, the same answer as not found.
    ''' </summary>
    Friend Function StructDataAlreadyExists(ByVal sTableStructData As IFeatureTable, ByVal LocationID As String, ByVal intType As Integer) As Boolean
        Try
            Dim pDrCol() As DataRow
            pDrCol = sTableStructData.DataTable.Select(String.Format("nazev='{0}' and typ={1}", LocationID, intType))
            If pDrCol.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:StructGeometryAlreadyExists", ex, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Turns Sqn-ordered ms_TabD rows into three coordinate arrays, from Value1, Value2 and Value3,
    ''' with nulls as 0. It hands them to the array overload as h, Sc and Sa respectively.
    ''' </summary>
    Private Sub InsertNewGeometryData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal structDR As structDataRelation, ByVal r() As DataRow)
        Try
            Dim pInt As Integer = r.Length - 1
            Dim X(pInt) As Double
            Dim Y(pInt) As Double
            Dim Z(pInt) As Double
            For i As Integer = 0 To pInt
                ' Coords
                If r(i).Item("Value1").GetType IsNot GetType(DBNull) Then
                    X(i) = CType(r(i).Item("Value1"), Double)
                Else
                    X(i) = 0.0R
                End If
                If r(i).Item("Value2").GetType IsNot GetType(DBNull) Then
                    Y(i) = CType(r(i).Item("Value2"), Double)
                Else
                    Y(i) = 0.0R
                End If
                If r(i).Item("Value3").GetType IsNot GetType(DBNull) Then
                    Z(i) = CType(r(i).Item("Value3"), Double)
                Else
                    Z(i) = 0.0R
                End If
            Next i
            InsertNewGeometryData(sTableStructData, nazev, structDR, X, Y, Z)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewGeometryData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Stores a geometry curve as one structured data row. typ is fixed at 1 whatever
    ''' structDR.TypeNo holds, and poznamka takes the description only if it is non-empty. h1 holds
    ''' the line string SetWKBLineStringToByteArray builds from Sc and h, and h2 the one built from
    ''' Sa and h. The row is added only after both arrays are written; an exception, such as a
    ''' Nothing description, is logged and no row is added.
    ''' </summary>
    Friend Sub InsertNewGeometryData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal structDR As structDataRelation, ByVal h() As Double, ByVal Sc() As Double, ByVal Sa() As Double)
        Try
            Dim pDr As DataRow
            pDr = sTableStructData.DataTable.NewRow
            pDr.Item("nazev") = nazev
            pDr.Item("typ") = 1
            ' Potřeba popisu objektu structdata
            If structDR.Description.Length > 0 Then pDr.Item("poznamka") = structDR.Description
            Dim i_ByteArrayDimension As Integer
            ' The buffer size follows the binary line string layout: 9 header bytes (byte order,
            ' type and point count) plus 16 bytes per point for two doubles. 4 points therefore
            ' need 73 bytes.
            i_ByteArrayDimension = 9 + (h.Length * 16)
            Dim ByteArray As Byte() = New Byte(i_ByteArrayDimension - 1) {}
            ' The variable is then reused as the starting write offset of 0 given to the writer;
            ' the second buffer below repeats the same sizing and reset.
            i_ByteArrayDimension = 0
            SetWKBLineStringToByteArray(Sc, h, i_ByteArrayDimension, ByteArray)
            pDr.Item("h1") = ByteArray

            i_ByteArrayDimension = 9 + (h.Length * 16)
            ByteArray = New Byte(i_ByteArrayDimension - 1) {}
            i_ByteArrayDimension = 0
            SetWKBLineStringToByteArray(Sa, h, i_ByteArrayDimension, ByteArray)
            pDr.Item("h2") = ByteArray
            sTableStructData.DataTable.Rows.Add(pDr)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewGeometryData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns Sqn-ordered rows into two arrays, Value1 as h and Value2 as Q, with nulls as 0, and
    ''' passes them to the array overload.
    ''' </summary>
    Private Sub InsertNewQHData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal structDR As structDataRelation, ByVal r() As DataRow)
        Try
            Dim pInt As Integer = r.Length - 1
            Dim X(pInt) As Double
            Dim Y(pInt) As Double
            For i As Integer = 0 To pInt
                ' Coords
                If r(i).Item("Value1").GetType IsNot GetType(DBNull) Then
                    X(i) = CType(r(i).Item("Value1"), Double)
                Else
                    X(i) = 0.0R
                End If
                If r(i).Item("Value2").GetType IsNot GetType(DBNull) Then
                    Y(i) = CType(r(i).Item("Value2"), Double)
                Else
                    Y(i) = 0.0R
                End If
            Next i
            InsertNewQHData(sTableStructData, nazev, structDR, X, Y)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewQHData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Stores a two-column curve as one structured data row. Its typ is structDR.TypeNo, which is
    ''' 2, 3 or 5 from the loaders here. h1 holds a line string built from Q and h, sized as in the
    ''' geometry variant, so 10 points need 169 bytes.
    ''' </summary>
    Friend Sub InsertNewQHData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal structDR As structDataRelation, ByVal h() As Double, ByVal Q() As Double)
        Try
            Dim pDr As DataRow
            pDr = sTableStructData.DataTable.NewRow
            pDr.Item("nazev") = nazev
            pDr.Item("typ") = structDR.TypeNo
            ' Potřeba popisu objektu structdata
            If structDR.Description.Length > 0 Then pDr.Item("poznamka") = structDR.Description
            Dim i_ByteArrayDimension As Integer
            i_ByteArrayDimension = 9 + (h.Length * 16)
            Dim ByteArray As Byte() = New Byte(i_ByteArrayDimension - 1) {}
            i_ByteArrayDimension = 0
            SetWKBLineStringToByteArray(Q, h, i_ByteArrayDimension, ByteArray)
            pDr.Item("h1") = ByteArray
            sTableStructData.DataTable.Rows.Add(pDr)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewQHData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts Sqn-ordered pattern rows into a time array from IntervalBegin and a value array
    ''' from DPValue, with nulls giving 0. The times become OLE Automation day numbers, so an
    ''' interval starting six hours into day zero gives 0.25. The values are then passed as h and
    ''' the times as Q to InsertNewQHData.
    ''' </summary>
    Private Sub InsertNewPatternData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal structDR As structDataRelation, ByVal r() As DataRow)
        Try
            Dim pInt As Integer = r.Length - 1
            Dim V(pInt) As Double
            Dim T(pInt) As Double
            Dim pDate As TimeSpan
            pDate = Nothing
            For i As Integer = 0 To pInt
                If r(i).Item("IntervalBegin").GetType IsNot GetType(DBNull) Then
                    ' Date to number
                    T(i) = Convert.ToDateTime(r(i).Item("IntervalBegin")).ToOADate
                    ' Number to date
                    pDate = TimeSpan.FromDays(T(i))
                    ' The day number is turned into a TimeSpan and back before storing; only that
                    ' TimeSpan's TotalDays is kept.
                    T(i) = pDate.TotalDays
                Else
                    T(i) = 0.0R
                End If
                ' Values
                If r(i).Item("DPValue").GetType IsNot GetType(DBNull) Then
                    V(i) = CType(r(i).Item("DPValue"), Double)
                Else
                    V(i) = 0.0R
                End If
            Next i
            ' 5 - Pattern
            InsertNewQHData(sTableStructData, nazev, structDR, V, T)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewPatternData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Merges ms_Material rows, read in OBJECTID order, into the material table by name (MUID);
    ''' rows with a null or empty MUID are skipped. EQRough becomes k, with a default of 0.000001,
    ''' and Manning becomes n, with a default of 0.014. Existing materials get k and n replaced, and
    ''' new ones are inserted with a two-character code.
    ''' </summary>
    Private Sub LoadMaterialTable(ByVal dbCon As OleDb.OleDbConnection, ByRef sTableMaterial As IFeatureTable)
        Try
            Dim pdTable_Material As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_Material order by OBJECTID")
            If pdTable_Material.Rows.Count > 0 Then
                Dim pDr() As DataRow
                Dim i, i_max, i_percentage As Integer
                Dim m_Name As String
                Dim m_k, m_n As Double
                i_max = pdTable_Material.Rows.Count - 1
                i_percentage = 0
                unEdService.ProgressValue(i_percentage)
                For i = 0 To i_max
                    If CInt(CDbl(100 * i) / CDbl(i_max + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(i_max + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If
                    If Not TypeOf pdTable_Material.Rows(i).Item("MUID") Is DBNull AndAlso pdTable_Material.Rows(i).Item("MUID").ToString.Length > 0 Then
                        m_Name = pdTable_Material.Rows(i).Item("MUID").ToString
                        If pdTable_Material.Rows(i).Item("EQRough").GetType IsNot GetType(DBNull) Then
                            m_k = CType(pdTable_Material.Rows(i).Item("EQRough"), Double)
                        Else
                            m_k = 0.000001R
                        End If
                        If pdTable_Material.Rows(i).Item("Manning").GetType IsNot GetType(DBNull) Then
                            m_n = CType(pdTable_Material.Rows(i).Item("Manning"), Double)
                            ' When the database reports Manning values as M, n is stored as its
                            ' reciprocal, so an M of 75 gives an n of about 0.0133. Because this
                            ' is Double division, an M of 0 gives positive infinity instead of an
                            ' error.
                            If boolIsManningM Then
                                m_n = 1 / m_n
                            End If
                        Else
                            m_n = 0.014R
                        End If
                        ' The name is matched with quotes doubled, so a material named A'B is
                        ' found, and only the first match is updated.
                        pDr = sTableMaterial.DataTable.Select(String.Format("nazev='{0}'", m_Name.Replace("'", "''")))
                        If pDr.Length > 0 Then
                            UpdateMaterial(pDr(0), m_k, m_n)
                        Else
                            ' The code is the first two characters of the name, or the whole name
                            ' when it is shorter: Concrete gives Co, and A gives A.
                            InsertNewMaterial(sTableMaterial, m_Name, m_Name.ToString.Substring(0, Math.Min(2, m_Name.Length)), m_k, m_n)
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadMaterialTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a material row from the table's schema with name and code, fills k and n through
    ''' UpdateMaterial, and adds it. A failure such as a constraint on Add is logged and the row is
    ''' dropped.
    ''' </summary>
    Friend Sub InsertNewMaterial(ByRef sTableMaterial As IFeatureTable, ByVal nazev As String, ByVal znacka As String, ByVal k As Double, ByVal n As Double)
        Try
            Dim pNewRow As DataRow = sTableMaterial.DataTable.NewRow
            pNewRow.Item("nazev") = nazev
            pNewRow.Item("znacka") = znacka
            UpdateMaterial(pNewRow, k, n)
            sTableMaterial.DataTable.Rows.Add(pNewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewMaterial", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes both values in place; used both for existing rows and for new rows before they are
    ''' added.
    ''' </summary>
    Friend Sub UpdateMaterial(ByRef row As DataRow, ByVal k As Double, ByVal n As Double)
        row.Item("k") = k
        row.Item("n") = n
    End Sub

    ''' <summary>
    ''' Imports ms_CRS cross-sections into the profile table, first making sure a profile type 0
    ''' with the localized user-type name exists. Each MUID not already present gets its Sqn-ordered
    ''' ms_CRSD points. These are stored as a binary polygon for TypeNo 3 and above, or as a line
    ''' string for lower or null TypeNo. The points are measured for width and height, and the
    ''' profile is inserted with its description, or the ID when that is empty, as popis. Existing
    ''' profiles are left unchanged.
    ''' </summary>
    Private Sub LoadProfileTable(ByVal dbCon As OleDb.OleDbConnection, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable)
        Try
            Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM ms_CRS order by OBJECTID")
            Dim pInt As Integer
            If pdTable.Rows.Count > 0 Then
                If Not ProfileTypeAlreadyExists(sTableProfilType, 0) Then
                    InsertNewProfileType(sTableProfilType, 0, unEdService.GetLanguageCorrectTextOfItem("unEd.Import.user_type"))
                End If
                pInt = pdTable.Rows.Count - 1
                Dim i, i_percentage As Integer
                i_percentage = 0
                unEdService.ProgressValue(i_percentage)
                For i = 0 To pInt
                    If CInt(CDbl(100 * i) / CDbl(pInt + 1)) <> i_percentage Then
                        i_percentage = CInt(CDbl(100 * i) / CDbl(pInt + 1))
                        unEdService.ProgressValue(i_percentage)
                    End If

                    If pdTable.Rows(i).Item("MUID").GetType IsNot GetType(DBNull) AndAlso pdTable.Rows(i).Item("MUID").ToString.Length > 0 Then
                        Dim CrsID As String = pdTable.Rows(i).Item("MUID").ToString
                        Dim width As Double = 0.0R
                        Dim height As Double = 0.0R
                        ' width and height start at 0 for each cross-section. The existence check
                        ' fills them only for profiles already present, which are not touched.
                        If Not ProfileAlreadyExists(sTableProfil, CrsID, width, height) Then
                            Dim popis As String
                            If pdTable.Rows(i).Item("Description").GetType IsNot GetType(DBNull) AndAlso pdTable.Rows(i).Item("Description").ToString.Length > 0 Then
                                popis = pdTable.Rows(i).Item("Description").ToString
                            Else
                                popis = CrsID
                            End If

                            Dim geom_byte_array() As Byte = New Byte() {}
                            Dim datatype As Integer = -1
                            If Not TypeOf pdTable.Rows(i).Item("TypeNo") Is DBNull Then datatype = CType(pdTable.Rows(i).Item("TypeNo"), Integer)
                            ' A null TypeNo becomes -1 and so joins the values below 3 as data
                            ' type 2 (line string); 3 and above become data type 1 (polygon).
                            If datatype < 3 Then datatype = 2 Else datatype = 1
                            ' ms_CRSD is read in full for each new cross-section and filtered in
                            ' memory by the quote-doubled CrsID, sorted by Sqn.
                            Dim pdrCRSD() As DataRow = GetDataTable(dbCon, "select * from ms_CRSD").Select(String.Format("CrsID='{0}'", CrsID.Replace("'", "''")), "Sqn")
                            If pdrCRSD IsNot Nothing AndAlso pdrCRSD.Count > 0 Then
                                Dim i_max As Integer = pdrCRSD.Count - 1
                                Dim HX(i_max) As Double
                                Dim WZ(i_max) As Double
                                Dim i_datalength As Integer
                                Dim i2 As Integer
                                For i2 = 0 To i_max
                                    ' For polygons, HX and WZ are taken as they are. For line
                                    ' strings the two columns are swapped, so the HX array holds
                                    ' WZ and the WZ array holds HX. Null coordinates become 0.
                                    If datatype = 1 Then
                                        If Not TypeOf pdrCRSD(i2).Item("HX") Is DBNull Then
                                            HX(i2) = CType(pdrCRSD(i2).Item("HX"), Double)
                                        Else
                                            HX(i2) = 0.0R
                                        End If
                                        If Not TypeOf pdrCRSD(i2).Item("WZ") Is DBNull Then
                                            WZ(i2) = CType(pdrCRSD(i2).Item("WZ"), Double)
                                        Else
                                            WZ(i2) = 0.0R
                                        End If
                                    ElseIf datatype = 2 Then
                                        If Not TypeOf pdrCRSD(i2).Item("WZ") Is DBNull Then
                                            HX(i2) = CType(pdrCRSD(i2).Item("WZ"), Double)
                                        Else
                                            HX(i2) = 0.0R
                                        End If
                                        If Not TypeOf pdrCRSD(i2).Item("HX") Is DBNull Then
                                            WZ(i2) = CType(pdrCRSD(i2).Item("HX"), Double)
                                        Else
                                            WZ(i2) = 0.0R
                                        End If
                                    End If
                                Next i2

                                i_datalength = 0
                                If datatype = 1 Then
                                    ' Polygon size is 9 header bytes, plus 4 for the ring's point
                                    ' count, plus 16 per point, so 5 points need 93 bytes. The
                                    ' line string variant below drops the extra 4.
                                    i_datalength = 9 + (4 + HX.Length * 16)
                                    geom_byte_array = New Byte(i_datalength - 1) {}
                                    i_datalength = 0
                                    SetWKBPolygonToByteArray(HX, WZ, i_datalength, geom_byte_array)
                                ElseIf datatype = 2 Then
                                    i_datalength = 9 + (HX.Length * 16)
                                    geom_byte_array = New Byte(i_datalength - 1) {}
                                    i_datalength = 0
                                    SetWKBLineStringToByteArray(HX, WZ, i_datalength, geom_byte_array)
                                End If
                                ' Width comes from the HX array and height from the WZ array,
                                ' after the swap above. With no ms_CRSD rows, width and height
                                ' stay 0 and the shape array stays empty.
                                GetProfileWidthAndHeight(HX, WZ, datatype, width, height)
                            End If
                            ' InsertNewProfile leaves SHAPE unset for an empty array, so a profile
                            ' without points has no geometry.
                            InsertNewProfile(sTableProfil, CrsID, popis, width, height, geom_byte_array)

                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadProfileTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a profile with this name exists, and then copies its non-null width and
    ''' height into the ByRef arguments; otherwise the arguments keep the caller's values. The name
    ''' is quote-doubled for the filter. A failing lookup is logged and answered False.
    ''' </summary>
    Friend Function ProfileAlreadyExists(ByRef sTableProfil As IFeatureTable, ByVal CrsID As String, ByRef width As Double, ByRef height As Double) As Boolean
        Try
            Dim pDefQuery As String = String.Format("nazev='{0}'", CrsID.Replace("'", "''"))
            Dim pDrCol() As DataRow
            pDrCol = sTableProfil.DataTable.Select(pDefQuery)
            If pDrCol.Length > 0 Then
                If Not TypeOf pDrCol(0).Item("sirka") Is DBNull Then
                    width = CType(pDrCol(0).Item("sirka"), Double)
                End If
                If Not TypeOf pDrCol(0).Item("vyska") Is DBNull Then
                    height = CType(pDrCol(0).Item("vyska"), Double)
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:ProfileAlreadyExists", ex, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds one profile row from the table's schema; SHAPE is written only for a non-empty byte
    ''' array. A failure is logged and the row is dropped.
    ''' </summary>
    Friend Sub InsertNewProfile(ByRef sTableProfil As IFeatureTable, ByVal nazev As String, ByVal popis As String, ByVal sirka As Double, ByVal vyska As Double, ByVal byte_array() As Byte)
        Try
            Dim pNewRow As DataRow = sTableProfil.DataTable.NewRow
            pNewRow.Item("nazev") = nazev
            pNewRow.Item("popis") = popis
            pNewRow.Item("sirka") = sirka
            pNewRow.Item("vyska") = vyska
            If byte_array.Length > 0 Then pNewRow.Item("SHAPE") = byte_array
            sTableProfil.DataTable.Rows.Add(pNewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewProfile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Carries the relation type and description handed to the structured data inserters. The
    ''' loaders here create it with the parameterless form, so Description starts as Nothing, and
    ''' they set both fields before each insert. A Nothing description would make the inserters'
    ''' Length test throw, and no row would be added.
    ''' </summary>
    Friend Structure structDataRelation
        Public TypeNo As Integer
        Public Description As String
        Public Sub New(ByVal iTypeNo As Integer, ByVal sDescription As String)
            Me.TypeNo = iTypeNo
            Me.Description = sDescription
        End Sub
    End Structure

    ''' <summary>
    ''' True when the profile type table has a row whose hodnota equals the number. A failing lookup
    ''' is logged and answered False, which the callers treat as absent, so they insert the type.
    ''' </summary>
    Friend Function ProfileTypeAlreadyExists(ByVal sTableProfilType As IFeatureTable, ByVal ProfileTypeID As Integer) As Boolean
        Try
            Dim pDrCol() As DataRow
            pDrCol = sTableProfilType.DataTable.Select(String.Format("hodnota={0}", ProfileTypeID))
            If pDrCol.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:ProfileTypeAlreadyExists", ex, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds a profile type with a value and a name; used here to create type 0 before cross-section
    ''' profiles refer to it.
    ''' </summary>
    Friend Sub InsertNewProfileType(ByRef sTableProfilType As IFeatureTable, ByVal hodnota As Integer, ByVal nazev As String)
        Try
            Dim pNewRow As DataRow = sTableProfilType.DataTable.NewRow
            pNewRow.Item("hodnota") = hodnota
            pNewRow.Item("nazev") = nazev
            sTableProfilType.DataTable.Rows.Add(pNewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:InsertNewProfileType", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Measures a profile from its coordinate arrays; with an empty x, nothing changes. For data
    ''' type 1 the width is the x range, for data type 2 it is the largest x alone, and for other
    ''' types the width is left unchanged; the height is the y range for any type. A polygon with x
    ''' from -0.5 to 0.5 and y from 0 to 1.2 gives width 1.0 and height 1.2. A line string whose
    ''' largest x is 0.6 gives width 0.6.
    ''' </summary>
    Public Sub GetProfileWidthAndHeight(ByVal x() As Double, ByVal y() As Double, ByVal data_record_type As Integer, ByRef width As Double, ByRef height As Double)
        Try
            If x.Length > 0 Then
                Dim rangeX1 As Double = x.Min
                Dim rangeX2 As Double = x.Max
                If data_record_type = 1 Then
                    ' PolygonZ
                    width = (rangeX2 - rangeX1)
                ElseIf data_record_type = 2 Then
                    ' PolylineZ
                    width = rangeX2
                End If
                ' y must not be empty when x is not, because Min on an empty array throws; that is
                ' logged and leaves height unchanged.
                Dim rangeY1 As Double = y.Min
                Dim rangeY2 As Double = y.Max
                height = (rangeY2 - rangeY1)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:GetProfileWidthAndHeight", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a version string of the form A.B, or an empty string when none can be read. A
    ''' key/value metadata table is tried first, combining the KeyValue of its model-version key
    ''' with that of its Version key. Otherwise the first row of m_CFGVersion, which must carry the
    ''' expected description text exactly, supplies the major and minor version. Both parts must be
    ''' non-empty. Errors are swallowed without logging and also give an empty string, which makes
    ''' OpenMUPFile skip the file.
    ''' </summary>
    Private Function GetGeoDbVersion(ByVal dbCon As OleDb.OleDbConnection) As String
        Try
            Dim userTables As List(Of String) = GetListOfUserTables(dbCon)
            If userTables IsNot Nothing AndAlso userTables.Count > 0 Then
                If userTables.Contains("DHI__MetaData") Then
                    Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM DHI__MetaData")
                    If pdTable.Rows.Count > 0 Then
                        Dim i_max As Integer = pdTable.Rows.Count - 1
                        Dim strModelVersion As String = String.Empty
                        Dim strVersion As String = String.Empty
                        For i As Integer = 0 To i_max
                            Select Case pdTable.Rows(i).Item("KeyName").ToString
                                Case "DHI Basic Data Model Version"
                                    strModelVersion = pdTable.Rows(i).Item("KeyValue").ToString
                                Case "Version"
                                    strVersion = pdTable.Rows(i).Item("KeyValue").ToString
                            End Select
                        Next i
                        If strModelVersion.Length > 0 AndAlso strVersion.Length > 0 Then
                            Return String.Format("{0}.{1}", strModelVersion, strVersion)
                        End If
                    End If
                ElseIf userTables.Contains("m_CFGVersion") Then
                    Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM m_CFGVersion")
                    If pdTable.Rows.Count > 0 AndAlso String.Equals(pdTable.Rows(0).Item("Description").ToString, "MU ESRI Personal Geodatabase") Then
                        Dim strMajor As String = String.Empty
                        Dim strMinor As String = String.Empty
                        strMajor = pdTable.Rows(0).Item("Major_Version").ToString
                        strMinor = pdTable.Rows(0).Item("Minor_Version").ToString
                        If strMajor.Length > 0 AndAlso strMinor.Length > 0 Then
                            Return String.Format("{0}.{1}", strMajor, strMinor)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the unit settings from m_CFGUEnvItem and sets boolIsManningM when the Unit of the
    ''' cs_Manning item is exactly Manning; only the first cs_Manning row counts. There is no Try
    ''' here: a DBNull Unit, which CType cannot convert to String, throws into OpenMUPFile's Catch
    ''' and stops the import.
    ''' </summary>
    Private Sub CheckEnvironmentalVariablesConfig(ByVal dbCon As OleDb.OleDbConnection)
        'cs_Manning
        'cs_Darcy-Weisbach
        boolIsManningM = False
        Dim pdTable As DataTable = GetDataTable(dbCon, "SELECT * FROM m_CFGUEnvItem")
        Dim pdFiltr() As DataRow = pdTable.Select("Item='cs_Manning'")
        If pdFiltr.Length > 0 AndAlso CType(pdFiltr(0)("Unit"), String) = "Manning" Then
            boolIsManningM = True
        End If
        pdTable.Dispose()
    End Sub

#End Region
    ''' <summary>
    ''' Looks up a node by its UNEDID and returns that same UNEDID when found. It returns an empty
    ''' string when there is no match or the Select fails, so in effect it tests whether the ID
    ''' exists.
    ''' </summary>
    Private Function GetNodeID(ByVal sTableUzel As IFeatureTable, ByVal NodeName As String) As String
        Dim pStr As String = ""
        Try
            Dim pDR() As DataRow = sTableUzel.DataTable.Select(String.Format("UNEDID='{0}'", NodeName))
            If pDR.Length > 0 Then
                pStr = pDR(0).Item("UNEDID").ToString
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:GetNodeID", ex, "")
        End Try
        Return pStr
    End Function

    ''' <summary>
    ''' Delegates to unEdService, passing the node table's name and the point, and returns its
    ''' result unchanged.
    ''' </summary>
    Friend Function GetNodeID(ByVal sTableUzel As IFeatureTable, ByVal p As unEdPoint) As String
        Return unEdService.GetFeatureObjectIDWithinGeocodingSnapTolerance(sTableUzel.Name, p)
    End Function

    ''' <summary>
    ''' Builds the per-table optional column definitions from an XML structure file in the user's
    ''' documents folder, under the application name and an UpdateStructure subfolder. A missing
    ''' file changes nothing, and a file whose root is not unEdFeatureStructure only shows an error
    ''' box. Each child of the tables element whose name is one of the seven feature tables fills
    ''' the matching ByRef dictionary. The expected nesting is root, tables, table element, columns,
    ''' item, with the column settings as item attributes.
    ''' </summary>
    Friend Sub LoadOptionalAttributesStructureFile(ByRef sOptionalAttributes_Uzel As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_Usek As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_CS As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_OK As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_Otvor As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_Povodi As Dictionary(Of String, DataColumn), ByRef sOptionalAttributes_UzlovyVtok As Dictionary(Of String, DataColumn))
        Try
            ' load optional attributes from XML into dataFeature

            ' creates directory path to user update structure folder
            Dim strAppConfigUpdateStruct As String = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.Personal), unEdService.GetApplicationName())
            strAppConfigUpdateStruct = My.Computer.FileSystem.CombinePath(strAppConfigUpdateStruct, "UpdateStructure")

            ' creates full name for structure file
            strAppConfigUpdateStruct = My.Computer.FileSystem.CombinePath(strAppConfigUpdateStruct, "update_brararex.kanal_structure_for_mikeurban.xml")

            If My.Computer.FileSystem.FileExists(strAppConfigUpdateStruct) Then
                ' creates new xml document
                Dim xml_doc As New Xml.XmlDocument
                xml_doc.Load(strAppConfigUpdateStruct)

                Dim xml_root As Xml.XmlNode = xml_doc.DocumentElement
                If Not String.Equals(xml_root.Name, "unEdFeatureStructure") Then
                    Windows.Forms.MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_not_unEd_structural_file"), strAppConfigUpdateStruct, vbNewLine), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Else

                    Dim x_node_tables As Xml.XmlNode = xml_root.SelectSingleNode("tables")
                    If x_node_tables IsNot Nothing AndAlso x_node_tables.HasChildNodes Then

                        For ii As Integer = 0 To x_node_tables.ChildNodes.Count - 1

                            ' Element names are compared exactly, so a tables child named K_Uzel
                            ' is ignored.
                            Select Case x_node_tables.ChildNodes.Item(ii).Name
                                Case "k_uzel"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_Uzel)
                                Case "k_usek"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_Usek)
                                Case "k_cerpadlo"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_CS)
                                Case "k_preliv"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_OK)
                                Case "k_otvor"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_Otvor)
                                Case "povodi"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_Povodi)
                                Case "uzlovy_vtok"
                                    LoadFeatureTableOptionalAttributes(x_node_tables.ChildNodes.Item(ii), sOptionalAttributes_UzlovyVtok)
                            End Select
                        Next

                    End If
                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadOptionalAttributesStructureFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the item elements under columns and turns each into a DataColumn keyed by its name
    ''' attribute. The dictionary is created only when at least one item exists. An item whose name
    ''' is already a key is skipped, so the first definition wins. A missing columns element, or a
    ''' value that cannot be converted, throws and is logged; items already added stay, and the
    ''' table's later items are lost.
    ''' </summary>
    Private Sub LoadFeatureTableOptionalAttributes(ByVal root As Xml.XmlNode, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim xList_optional_attributes As Xml.XmlNodeList = root.SelectSingleNode("columns").SelectNodes("item")
            Dim i_max As Integer = xList_optional_attributes.Count
            If i_max > 0 Then
                i_max -= 1
                ' load structure information about optional user defined attributes
                If sOptionalAttributes Is Nothing Then sOptionalAttributes = New Dictionary(Of String, DataColumn)
                Dim s_value As String

                For i As Integer = 0 To i_max
                    Dim key As String = GetElementAttributeValue(xList_optional_attributes.Item(i), "name")
                    If Not sOptionalAttributes.ContainsKey(key) Then

                        Dim col As New DataColumn
                        With col
                            .ColumnName = key

                            s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "description")
                            If s_value.Length > 0 Then
                                .Caption = s_value
                            Else
                                .Caption = .ColumnName
                            End If

                            s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "data_type")
                            ' data_type must be a full type name such as System.Int32, which
                            ' Type.GetType resolves for core types. The default-value conversion
                            ' below switches on that same full name.
                            .DataType = System.Type.GetType(s_value)

                            If String.Equals(s_value, "System.String") Then
                                ' load max num chars
                                s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "max_length")
                                ' check on numeric value
                                If s_value.Length < 1 OrElse Not IsNumeric(s_value) Then s_value = "250"
                                ' Strings get a MaxLength from max_length, falling back to 250
                                ' when it is missing or not numeric: 40 gives 40, and abc gives
                                ' 250.
                                .MaxLength = CInt(s_value)
                            End If

                            ' load default value
                            s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "default_value")
                            ' A default is converted to the column type with VB conversions,
                            ' Single and Double through StringToNumber, and types not listed get
                            ' no default. An absent default_value gives DBNull, which the loaders
                            ' then copy into rows whose source value is null.
                            If s_value.Length > 0 Then
                                Select Case .DataType.FullName
                                    Case "System.String"
                                        ' text
                                        .DefaultValue = s_value
                                    Case "System.Int16"
                                        ' numeric
                                        .DefaultValue = CShort(s_value)
                                    Case "System.Int32"
                                        .DefaultValue = CInt(s_value)
                                    Case "System.Single"
                                        .DefaultValue = CSng(StringToNumber(s_value))
                                    Case "System.Double"
                                        .DefaultValue = CDbl(StringToNumber(s_value))
                                    Case "System.DateTime"
                                        .DefaultValue = CDate(s_value)
                                    Case "System.Boolean"
                                        .DefaultValue = CBool(s_value)
                                    Case "System.Byte"
                                        .DefaultValue = CByte(s_value)
                                End Select
                            Else
                                .DefaultValue = DBNull.Value
                            End If

                            ' unique and auto_increment are parsed with CBool, which accepts True
                            ' and False as well as numeric text such as 1 or 0. An auto-increment
                            ' column counts from 1 in steps of 1.
                            s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "unique")
                            If s_value.Length > 0 Then .Unique = CBool(s_value)

                            s_value = GetElementAttributeValue(xList_optional_attributes.Item(i), "auto_increment")
                            If s_value.Length > 0 Then
                                .AutoIncrement = CBool(s_value)
                                ' number
                                .AutoIncrementSeed = 1
                                .AutoIncrementStep = 1
                            End If

                        End With
                        ' The column object is stored without being attached to any table. The
                        ' loaders in this module use only its DataType and DefaultValue when
                        ' copying values.
                        sOptionalAttributes.Add(key, col)
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadFeatureTableOptionalAttributes", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of the named attribute of an XML element. It returns an empty string when
    ''' the node is Nothing, has no attributes or lacks that attribute. GetNamedItem is tried first
    ''' and the attribute indexer is the fallback. XML attribute names are case-sensitive, so Name
    ''' does not match name.
    ''' </summary>
    Private Function GetElementAttributeValue(ByVal root As Xml.XmlNode, ByVal strAttributeName As String) As String
        Try
            If root IsNot Nothing Then
                If root.Attributes.Count > 0 Then
                    Dim x As Xml.XmlNode = root.Attributes.GetNamedItem(strAttributeName)
                    If x IsNot Nothing Then Return x.InnerText
                    Dim xa As Xml.XmlAttribute = root.Attributes(strAttributeName)
                    If xa IsNot Nothing Then Return xa.Value
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:GetElementAttributeValue", ex, "")
        End Try
        Return String.Empty
    End Function


End Module
