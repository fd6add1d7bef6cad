' Imports one scenario of a hydraulic drainage model, stored in an SQLite file, into the host's
' feature tables: k_uzel, k_usek, r_junction, r_cross_section, r_reach, povodi, c_stoka and
' c_profil_nazev. OpenSewerGemsSQLiteDatabase reads the active scenario and the alternative chain
' of each data category, then lists the live domain elements. It calls per-type loaders in three
' passes (nodes, then links, then catchments), reads selection sets, and finally places the
' cross-sections. Each loader resolves its rows through GetTheRightAlternativeID, converts feet
' and acres to metres and hectares, and creates a feature through GetPointFeature, GetLineFeature
' or GetPolygonFeature. The module-level dictionaries carry state between passes: element labels
' and notes, the table each node landed in, and the neighbouring link vertices of each
' cross-section, so the pass order must be kept.
Imports Mono.Data.Sqlite
Imports HydraVyp.Profile
Imports sellaTia.TypeLib

''' <summary>
''' modul je urcen pro import dat ze systemu Bentley SewerGEMS
''' </summary>
''' <remarks></remarks>
Friend Module unEdImportSewerGEMS

    ''' <summary>
    ''' feet to meters
    ''' </summary>
    ''' <remarks></remarks>
    Private Const FeetToMeters As Double = 0.3048

    ''' <summary>
    ''' acres to hectares
    ''' </summary>
    ''' <remarks></remarks>
    Private Const AcresToHectares As Double = 0.404685642

    ''' <summary>
    ''' slovnik pro vazbu ID prvku z SewerGEMS na nazev prvku
    ''' </summary>
    ''' <remarks></remarks>
    Private ElementIdLabelDict As Dictionary(Of Integer, String) = Nothing

    ''' <summary>
    ''' slovnik pro vazbu ID prvku z SewerGEMS na poznamku u prvku
    ''' </summary>
    ''' <remarks></remarks>
    Private ElementIdNoteDict As Dictionary(Of Integer, String) = Nothing

    ''' <summary>
    ''' slovnik pro vazbu ID uzlu na tabulku
    ''' </summary>
    ''' <remarks></remarks>
    Private NodeParentTableDict As Dictionary(Of Integer, String) = Nothing

    ''' <summary>
    ''' slovnik pro vazbu ID uzlu prikresu na pole se vstupnimi a vystupnimi uzly prikresu
    ''' </summary>
    ''' <remarks></remarks>
    Private CrossSectionInOutPointsDict As Dictionary(Of Integer, unEdPoint()) = Nothing

    ''' <summary>
    ''' instance tridy pro praci s profily odvodnovaciho systemu
    ''' </summary>
    ''' <remarks></remarks>
    Private oProfile As New HydraVyp.Profile.Profile

    ''' <summary>
    ''' identifikator typu alternativy
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum enumAlternativeTypeID As Integer
        ''' <summary>
        ''' Values match the AlternativeTypeID column of HMIScenarioAlternative.
        ''' FillDataFromTable_HMIScenarioAlternative keeps alternatives only for the eight members
        ''' that have a list in clsAlternativeTypeID and ignores rows of every other type.
        ''' </summary>
        DataSetGeometry = 1
        DataSetTopology = 2
        ActiveTopology = 3
        Physical = 4
        BoundaryCondition = 5
        Hydrology = 7
        Output = 8
        RainfallRunoff = 10
        WaterQuality = 11
        SanitaryLoading = 12
        InfiltrationAndInflow = 13
        SCADA = 14
        InitialSettings = 21
        Operational = 22
        EnergyCost = 28
        Headloss = 40
        Design = 41
        SystemFlows = 45
        UserDataExtensions = 100
    End Enum

    ''' <summary>
    ''' Values match HMIDomainElement.DomainElementTypeID. The raw code is cast straight to this
    ''' enum without validation, so an unknown code matches none of the dispatch branches in
    ''' OpenSewerGemsSQLiteDatabase and that element produces no feature.
    ''' </summary>
    Private Enum enumDomainElementTypeID As Integer
        Manhole = 1                     ' sachta
        CatchBasin = 2                  ' uliční vpust
        Conduit = 3                     ' stoka potrubí
        Channel = 4                     ' stoka prirodni koryto
        Outfall = 5                     ' ustí do recipientu
        Catchment = 6                   ' povodi
        Pond = 7                        ' retencni nadrz nebo detencni nadrz
        PondOutletStructure = 8         ' vypustny objekt nadrze
        CrossSection = 9                ' prikres
        Gutter = 10                     ' odtokovy zleb
        WetWell = 12                    ' cerpaci jimka
        PressureJunction = 13           ' uzel - uzlovy bod v tlakove siti
        PressurePipe = 14               ' usek - tlakovy usek
        Transition = 15                 ' prechodovy kus
        Lateral = 24                    ' roura
        Tap = 26                        ' pripojovaci bod
        Pump = 68                       ' cerpadlo
        PumpStation = 700               ' cerpaci stanice
        LowImpactDevelopmentControl = 701   ' retencni prvek
        PropertyConnection = 810        ' pripojovaci bod - pro pripojky
    End Enum

    ''' <summary>
    ''' trida pro vazbu na AlternativeID jednotlivych metadat
    ''' </summary>
    ''' <remarks></remarks>
    Private Class clsAlternativeTypeID
        ''' <summary>
        ''' Each list holds at index 0 the alternative that the active scenario uses for that data
        ''' category. After FillDataFromTable_HMIAlternative, the chain of its parent alternatives
        ''' follows, ordered from nearest to farthest, and GetTheRightAlternativeID searches them in
        ''' that order.
        ''' </summary>
        Public DataSetGeometry As List(Of Integer)
        Public DataSetTopology As List(Of Integer)
        Public ActiveTopology As List(Of Integer)
        Public Physical As List(Of Integer)
        Public Hydrology As List(Of Integer)
        Public InitialSettings As List(Of Integer)
        Public Operational As List(Of Integer)
        Public UserDataExtensions As List(Of Integer)

        ''' <summary>
        ''' All eight lists start empty. A category with no row in HMIScenarioAlternative stays
        ''' empty, and the later code reads index 0 of every list, so every category must be present
        ''' in the active scenario.
        ''' </summary>
        Public Sub New()
            DataSetGeometry = New List(Of Integer)
            DataSetTopology = New List(Of Integer)
            ActiveTopology = New List(Of Integer)
            Physical = New List(Of Integer)
            Hydrology = New List(Of Integer)
            InitialSettings = New List(Of Integer)
            Operational = New List(Of Integer)
            UserDataExtensions = New List(Of Integer)
        End Sub
    End Class

#Region "Public subroutines"
    ''' <summary>
    ''' nacte data ze zadaneho SQLite souboru pochazejiciho z programu Bentley SewerGEMS
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub OpenSewerGemsSQLiteDatabase(strFile As String)
        ' Entry point of the import. An exception thrown by any nested loader lands in the Catch
        ' below, which logs it and abandons the rest of the import; features already added to the
        ' host tables are not removed here.
        Dim dbConnection As SQLiteConnection = Nothing
        Try
            dbConnection = New SQLiteConnection("Data Source=" & strFile)
            If Not dbConnection Is Nothing Then
                ' open connection
                dbConnection.Open()
                ' Table names from the schema serve as a format check: a file lacking any of the
                ' three core tables is closed without importing anything.
                Dim listOfTableName As List(Of String) = GetListOfTables(dbConnection)

                If listOfTableName IsNot Nothing AndAlso listOfTableName.Count > 0 _
                    AndAlso listOfTableName.Contains("HMIDomainDataSet") _
                    AndAlso listOfTableName.Contains("HMIScenarioAlternative") _
                    AndAlso listOfTableName.Contains("HMIDomainElement") Then  ' pokud soubor obsahuje tabulky v danem rozsahu

                    ' DomainDataSetID filters every element query below, and ActiveScenarioID
                    ' selects which alternatives are used, so both must be known before any loader
                    ' runs.
                    Dim DomainDataSetID As Integer = 0
                    Dim ActiveScenarioID As Integer = 0
                    Dim AlternativeTypeID As clsAlternativeTypeID = Nothing
                    ' These three steps must run in this order: the data set gives the scenario,
                    ' the scenario gives the alternative of each category, and the alternative
                    ' chains are completed before any per-element lookup uses them. A False result
                    ' skips the import without any message.
                    If FillDataFromTable_HMIDomainDataSet(dbConnection, DomainDataSetID, ActiveScenarioID) Then
                        If FillDataFromTable_HMIScenarioAlternative(dbConnection, ActiveScenarioID, AlternativeTypeID) Then
                            If FillDataFromTable_HMIAlternative(dbConnection, AlternativeTypeID) Then
                                Dim listOfDomainElementID As List(Of Integer) = Nothing
                                Dim listOfDomainElementTypeID As List(Of enumDomainElementTypeID) = Nothing
                                ' Element IDs and type codes come back as two parallel lists
                                ' sharing an index; the dispatch loops and
                                ' LoadSelection_HMISelectionSet both index them together.
                                LoadAllData_HMIDomainElement(dbConnection, DomainDataSetID, listOfDomainElementID, listOfDomainElementTypeID)
                                ' Labels and notes must be loaded before any feature is created,
                                ' because every Get*Feature call looks up the element's label in
                                ' ElementIdLabelDict.
                                LoadAllData_HMIModelingElement(dbConnection, DomainDataSetID, listOfDomainElementID)

                                ' The import goes on only for two or more live elements; with zero
                                ' or one, nothing is created.
                                If listOfDomainElementID IsNot Nothing AndAlso listOfDomainElementID.Count > 1 Then
                                    ' Both per-import dictionaries are reset here, so state from a
                                    ' previous file cannot leak into node connections or
                                    ' cross-section placement. CrossSectionInOutPointsDict is
                                    ' created lazily by the first cross-section loaded.
                                    NodeParentTableDict = New Dictionary(Of Integer, String)
                                    CrossSectionInOutPointsDict = Nothing

                                    ' update struktury tabulek podle obsahu pro import
                                    UpdateStructureOfTables()

                                    ' Progress is reported as a whole percentage of the element
                                    ' count, and only when the value changes. For 400 elements, ii
                                    ' = 3 gives CInt(300 / 400) = CInt(0.75) = 1, so the service
                                    ' is told 1% at the fourth element and hears nothing more
                                    ' until the value reaches 2.
                                    Dim iMaxCount As Integer = listOfDomainElementID.Count - 1
                                    Dim iCurrentProgressValue As Integer = 0
                                    For ii As Integer = 0 To iMaxCount
                                        If iCurrentProgressValue <> CInt(100 * ii / (iMaxCount + 1)) Then
                                            iCurrentProgressValue = CInt(100 * ii / (iMaxCount + 1))
                                            unEdImportMain.unEdService.ProgressValue(iCurrentProgressValue)
                                        End If

                                        ' First pass, nodes only. Every node loader registers its
                                        ' ID in NodeParentTableDict, and cross-sections also
                                        ' register in CrossSectionInOutPointsDict. Links in the
                                        ' second pass look up their end nodes there, so all nodes
                                        ' must exist first.
                                        If listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Manhole Then
                                            LoadDataOfElementType_Manhole(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.CatchBasin Then
                                            LoadDataOfElementType_CatchBasin(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Outfall Then
                                            LoadDataOfElementType_Outfall(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.PondOutletStructure Then
                                            LoadDataOfElementType_PondOutletStructure(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.CrossSection Then
                                            LoadDataOfElementType_CrossSection(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.WetWell Then
                                            LoadDataOfElementType_WetWell(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.PressureJunction Then
                                            LoadDataOfElementType_PressureJunction(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Transition Then
                                            LoadDataOfElementType_Transition(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Tap Then
                                            LoadDataOfElementType_Tap(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Pump Then
                                            LoadDataOfElementType_Pump(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.PropertyConnection Then
                                            LoadDataOfElementType_PropertyConnection(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        End If
                                    Next

                                    ' Second pass, links. Each link connects to its end-node
                                    ' features by table and label, and Conduit, Channel and Gutter
                                    ' also fill the inflow and outflow slots of any cross-section
                                    ' they touch.
                                    iCurrentProgressValue = 0
                                    For ii As Integer = 0 To iMaxCount
                                        If iCurrentProgressValue <> CInt(100 * ii / (iMaxCount + 1)) Then
                                            iCurrentProgressValue = CInt(100 * ii / (iMaxCount + 1))
                                            unEdImportMain.unEdService.ProgressValue(iCurrentProgressValue)
                                        End If

                                        If listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Conduit Then
                                            LoadDataOfElementType_Conduit(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Channel Then
                                            LoadDataOfElementType_Channel(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Gutter Then
                                            LoadDataOfElementType_Gutter(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.PressurePipe Then
                                            LoadDataOfElementType_PressurePipe(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        ElseIf listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Lateral Then
                                            LoadDataOfElementType_Lateral(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        End If
                                    Next

                                    ' Third pass, catchments. A catchment attaches to its
                                    ' receiving node only if that node was created in the first
                                    ' pass.
                                    iCurrentProgressValue = 0
                                    For ii As Integer = 0 To iMaxCount
                                        If iCurrentProgressValue <> CInt(100 * ii / (iMaxCount + 1)) Then
                                            iCurrentProgressValue = CInt(100 * ii / (iMaxCount + 1))
                                            unEdImportMain.unEdService.ProgressValue(iCurrentProgressValue)
                                        End If

                                        If listOfDomainElementTypeID(ii) = enumDomainElementTypeID.Catchment Then
                                            LoadDataOfElementType_Catchment(dbConnection, listOfDomainElementID(ii), AlternativeTypeID)
                                        End If
                                    Next

                                    ' Selection sets are read after all links exist, because they
                                    ' tag existing k_usek features with the set name.
                                    LoadSelection_HMISelectionSet(dbConnection, DomainDataSetID, listOfDomainElementID, listOfDomainElementTypeID)

                                    ' uprava polohy prikresu
                                    If CrossSectionInOutPointsDict IsNot Nothing AndAlso CrossSectionInOutPointsDict.Count > 0 Then
                                        ' Placement needs the neighbouring link vertices, which
                                        ' are known only after the link pass, so this stage runs
                                        ' last. The progress counter restarts for it.
                                        Dim Current As Integer = 0
                                        iCurrentProgressValue = 0
                                        iMaxCount = CrossSectionInOutPointsDict.Count - 1

                                        For Each kvp As KeyValuePair(Of Integer, unEdPoint()) In CrossSectionInOutPointsDict
                                            If iCurrentProgressValue <> CInt(100 * Current / (iMaxCount + 1)) Then
                                                iCurrentProgressValue = CInt(100 * Current / (iMaxCount + 1))
                                                unEdImportMain.unEdService.ProgressValue(iCurrentProgressValue)
                                            End If

                                            ' Rotation comes first and end nodes second, so that
                                            ' AddFromToFeatureConnectionsToCrossSection places any
                                            ' missing end junction on the first and last vertex of
                                            ' the already rotated line.
                                            AdjustCrossSectionPosition(kvp.Key)
                                            AddFromToFeatureConnectionsToCrossSection(kvp.Key)

                                            Current += 1
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' close connection
                dbConnection.Close()
            End If
            ' On the normal path the connection is disposed here and the variable cleared, so the
            ' Finally block does not dispose it again. On an exception, the Finally block does the
            ' disposal, which also closes the connection.
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch ex As Exception
            ' Errors are logged under this module and method name rather than rethrown, so the
            ' caller gets no signal that the import stopped part way.
            GlobalWriteError("unEdImportSewerGEMS:OpenSewerGemsSQLiteDatabase", ex, "")
        Finally
            If dbConnection IsNot Nothing Then dbConnection.Dispose()
        End Try
    End Sub
#End Region

#Region "Private subroutines"
    ''' <summary>
    ''' ziska data z tabulky HMIDomainDataSet
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainDataSetID"></param>
    ''' <param name="ActiveScenarioID"></param>
    ''' <remarks></remarks>
    Private Function FillDataFromTable_HMIDomainDataSet(ByVal dbCon As SQLiteConnection, ByRef DomainDataSetID As Integer, ByRef ActiveScenarioID As Integer) As Boolean
        ' Only the first row of HMIDomainDataSet is read. An empty table returns False, which
        ' stops the import; both IDs are handed back through the ByRef parameters.
        Dim bRet As Boolean = False

        Dim sql As String = "SELECT * FROM HMIDomainDataSet"
        Dim cmd As SQLiteCommand = New SQLiteCommand(sql, dbCon)
        Dim reader As SQLiteDataReader = cmd.ExecuteReader
        If Not reader Is Nothing Then
            If reader.Read() Then
                DomainDataSetID = Convert.ToInt32(reader("DomainDataSetID"))
                ActiveScenarioID = Convert.ToInt32(reader("ActiveScenarioID"))

                bRet = True
            End If

            reader.Close()
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' ziska data z tabulky HMIScenarioAlternative
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <remarks></remarks>
    Private Function FillDataFromTable_HMIScenarioAlternative(ByVal dbCon As SQLiteConnection, ByVal ActiveScenarioID As Integer, ByRef AlternativeTypeID As clsAlternativeTypeID) As Boolean
        ' Collects the alternative that the active scenario uses for each of the eight tracked
        ' categories. It returns True once the reader exists, even when the scenario has no rows
        ' and the lists stay empty.
        Dim bRet As Boolean = False

        ' The scenario ID is an integer read from the file itself, and it is concatenated directly
        ' into the WHERE clause.
        Dim sql As String = "SELECT * FROM HMIScenarioAlternative WHERE ScenarioID=" & ActiveScenarioID
        Dim cmd As SQLiteCommand = New SQLiteCommand(sql, dbCon)
        Dim reader As SQLiteDataReader = cmd.ExecuteReader
        If Not reader Is Nothing Then
            AlternativeTypeID = New clsAlternativeTypeID
            Do While reader.Read()
                ' The raw column value is cast to the enum, and rows for categories without a list
                ' fall through the Select Case and are dropped. If a category appears twice, both
                ' IDs are added and the first one read becomes index 0.
                Select Case CType(reader("AlternativeTypeID"), enumAlternativeTypeID)
                    Case enumAlternativeTypeID.DataSetGeometry
                        AlternativeTypeID.DataSetGeometry.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.DataSetTopology
                        AlternativeTypeID.DataSetTopology.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.ActiveTopology
                        AlternativeTypeID.ActiveTopology.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.Physical
                        AlternativeTypeID.Physical.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.Hydrology
                        AlternativeTypeID.Hydrology.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.InitialSettings
                        AlternativeTypeID.InitialSettings.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.Operational
                        AlternativeTypeID.Operational.Add(Convert.ToInt32(reader("AlternativeID")))
                    Case enumAlternativeTypeID.UserDataExtensions
                        AlternativeTypeID.UserDataExtensions.Add(Convert.ToInt32(reader("AlternativeID")))
                End Select
            Loop
            reader.Close()

            bRet = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' ziska data z tabulky HMIAlternative
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <remarks></remarks>
    Private Function FillDataFromTable_HMIAlternative(ByVal dbCon As SQLiteConnection, ByRef AlternativeTypeID As clsAlternativeTypeID) As Boolean
        ' The statement ends with the equals sign so that FindAllParentIDs_HMIAlternative can
        ' append each alternative ID in turn.
        Dim sql As String = "SELECT ParentID FROM HMIAlternative WHERE AlternativeID="

        ' Every category is expanded to its full parent chain. Each list must already hold its
        ' scenario alternative at index 0.
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.DataSetGeometry)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.DataSetTopology)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.ActiveTopology)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.Physical)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.Hydrology)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.InitialSettings)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.Operational)
        FindAllParentIDs_HMIAlternative(dbCon, sql, AlternativeTypeID.UserDataExtensions)

        ' Always returns True; failures inside the chain walk surface as exceptions instead.
        Return True
    End Function

    ''' <summary>
    ''' doplni seznam o vsechny nadrazene alternativy
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="sql"></param>
    ''' <param name="list_of_id"></param>
    ''' <remarks></remarks>
    Private Sub FindAllParentIDs_HMIAlternative(ByVal dbCon As SQLiteConnection, ByVal sql As String, ByRef list_of_id As List(Of Integer))
        ' Walks up the alternative tree from the list's first entry, appending each parent. For
        ' scenario alternative 5 whose parent is 3, whose own parent is 1 with a NULL ParentID,
        ' the list [5] becomes [5, 3, 1]. The loop stops at the first DBNull parent.
        Dim ParentID As Object = Nothing
        ' Only index 0 seeds the walk; any other IDs already in the list are not expanded.
        Dim AlternativeID As Integer = list_of_id(0)

        Do
            ParentID = GetSingleValue(dbCon, sql & AlternativeID.ToString)
            If Not ParentID Is DBNull.Value Then
                AlternativeID = CInt(ParentID)
                list_of_id.Add(AlternativeID)
            End If
        Loop Until ParentID Is DBNull.Value
    End Sub

    ''' <summary>
    ''' ziska vsechny udaje z tabulky HMIDomainElement
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainDataSetID"></param>
    ''' <param name="ListOfDomainElementID"></param>
    ''' <param name="ListOfDomainElementTypeID"></param>
    ''' <remarks></remarks>
    Private Sub LoadAllData_HMIDomainElement(ByVal dbCon As SQLiteConnection, ByVal DomainDataSetID As Integer, ByRef ListOfDomainElementID As List(Of Integer), ByRef ListOfDomainElementTypeID As List(Of enumDomainElementTypeID))
        ' Deleted and prototype elements are excluded, so only live elements of the chosen data
        ' set are imported.
        Dim sql As String = "select DomainElementID, DomainElementTypeID from HMIDomainElement where IsDeleted=0 and IsPrototype=0 and DomainDataSetID=" & DomainDataSetID
        Dim cmd As SQLiteCommand = New SQLiteCommand(sql, dbCon)
        Dim reader As SQLiteDataReader = cmd.ExecuteReader
        If Not reader Is Nothing Then
            ' Both lists are created together and filled in the same loop, so index i in one
            ' always matches index i in the other.
            ListOfDomainElementID = New List(Of Integer)
            ListOfDomainElementTypeID = New List(Of enumDomainElementTypeID)

            Do While reader.Read
                ListOfDomainElementID.Add(Convert.ToInt32(reader("DomainElementID")))
                ListOfDomainElementTypeID.Add(CType(reader("DomainElementTypeID"), enumDomainElementTypeID))
            Loop

            reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' ziska vsechny udaje z tabulky HMIModelingElement
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainDataSetID"></param>
    ''' <param name="ListOfDomainElementID"></param>
    ''' <remarks></remarks>
    Private Sub LoadAllData_HMIModelingElement(ByVal dbCon As SQLiteConnection, ByVal DomainDataSetID As Integer, ByVal ListOfDomainElementID As List(Of Integer))
        ' Loads labels and notes for all non-deleted modeling elements of the data set, not only
        ' domain elements; selection sets, for instance, take their names from this dictionary
        ' too.
        Dim sql As String = "select ElementID, Label, Notes from HMIModelingElement where IsDeleted=0 and DomainDataSetID=" & DomainDataSetID
        Dim cmd As SQLiteCommand = New SQLiteCommand(sql, dbCon)
        Dim reader As SQLiteDataReader = cmd.ExecuteReader
        If Not reader Is Nothing Then
            ' Both dictionaries are replaced, not cleared, on each import. Dictionary.Add throws
            ' on a repeated ElementID, so the table must hold one non-deleted row per element.
            ElementIdLabelDict = New Dictionary(Of Integer, String)
            ElementIdNoteDict = New Dictionary(Of Integer, String)

            Dim element_id As Integer = 0
            Dim sValue As String = String.Empty

            Do While reader.Read
                element_id = Convert.ToInt32(reader("ElementID"))
                sValue = Convert.ToString(reader("Label"))
                ElementIdLabelDict.Add(element_id, sValue)

                ' A NULL note is stored as an empty string, so the note comparisons in the manhole
                ' and conduit loaders never call ToUpper or ToLower on Nothing.
                If reader("Notes") Is DBNull.Value Then
                    ElementIdNoteDict.Add(element_id, String.Empty)
                Else
                    sValue = Convert.ToString(reader("Notes"))
                    ElementIdNoteDict.Add(element_id, sValue)
                End If
            Loop

            reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' ziska selekce z tabulky se selekcemi
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="ListOfDomainElementID"></param>
    ''' <param name="ListOfDomainElementTypeID"></param>
    ''' <remarks></remarks>
    Private Sub LoadSelection_HMISelectionSet(ByVal dbCon As SQLiteConnection, ByVal DomainDataSetID As Integer, ByVal ListOfDomainElementID As List(Of Integer), ByVal ListOfDomainElementTypeID As List(Of enumDomainElementTypeID))
        ' Only selection sets of type 2 are read. Each carries its members as a packed blob of
        ' integer element IDs, together with a count.
        Dim sql As String = "select SelectionSetID, SelectionSetElementIDs, SelectionSetCount from HMISelectionSet " & _
                            "where SelectionSetType=2 and IsDeleted=0 and DomainDataSetID=" & DomainDataSetID
        Dim cmd As SQLiteCommand = New SQLiteCommand(sql, dbCon)
        Dim reader As SQLiteDataReader = cmd.ExecuteReader
        If Not reader Is Nothing Then
            ' c_stoka receives one row for each selection set that tags at least one link. k_usek
            ' is the table the link features were written to in the second pass.
            Dim tbls As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("c_stoka")        ' tabulka c_stoka
            Dim tblk As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_usek")        ' tabulka k_usek
            Dim ftrk As sellaTia.TypeLib.IFeature = Nothing
            ' One dictionary is reused for every RowAdd, with its two keys overwritten for each
            ' set.
            Dim dict As New Dictionary(Of String, Object)   ' pomocny dict
            dict.Add("nazev", String.Empty)
            dict.Add("popis", String.Empty)

            Dim objValue As Object = Nothing
            Dim byarr As Byte() = Nothing

            Dim SelectionSetID As Integer = 0
            Dim SelectionSetCount As Integer = 0
            Dim ElementTmpID As Integer = 0
            Dim iPos As Integer = 0
            Dim ElementIndex As Integer = 0
            Dim bElementInnSet As Boolean = False

            Do While reader.Read
                SelectionSetID = Convert.ToInt32(reader("SelectionSetID"))
                SelectionSetCount = Convert.ToInt32(reader("SelectionSetCount"))
                ' Empty sets and sets without a blob are skipped before any parsing.
                If SelectionSetCount <= 0 Then Continue Do

                objValue = reader("SelectionSetElementIDs")
                If objValue Is DBNull.Value Then Continue Do

                byarr = CType(objValue, Byte())
                ' The blob is read from offset 0 as SelectionSetCount consecutive integers. iPos
                ' carries the running position from one call to the next.
                iPos = 0
                bElementInnSet = False

                For ii As Integer = 0 To SelectionSetCount - 1
                    ElementTmpID = GetIntegerFromByteArray(iPos, byarr)
                    ' IndexOf is a linear search of the element list, so a set of m members costs
                    ' m scans. IDs that are not live elements of this data set give -1 and are
                    ' skipped.
                    ElementIndex = ListOfDomainElementID.IndexOf(ElementTmpID)

                    If ElementIndex < 0 Then Continue For

                    ' Only link types are tagged; node members of the set are ignored.
                    If ListOfDomainElementTypeID(ElementIndex) = enumDomainElementTypeID.Conduit OrElse _
                       ListOfDomainElementTypeID(ElementIndex) = enumDomainElementTypeID.PressurePipe OrElse _
                       ListOfDomainElementTypeID(ElementIndex) = enumDomainElementTypeID.Channel OrElse _
                       ListOfDomainElementTypeID(ElementIndex) = enumDomainElementTypeID.Gutter OrElse _
                       ListOfDomainElementTypeID(ElementIndex) = enumDomainElementTypeID.Lateral Then
                        ' The lookup uses the label as it stands now, including any _ID suffix
                        ' that GetLineFeature may have added. Members not found in k_usek are
                        ' skipped.
                        ftrk = tblk.Feature(ElementIdLabelDict(ElementTmpID))

                        If ftrk Is Nothing Then Continue For

                        ' The link's c_stoka column receives the set's label, which matches the
                        ' nazev written into c_stoka below. ElementIdLabelDict must therefore
                        ' contain the selection set's ID.
                        ftrk.DataRow("c_stoka") = ElementIdLabelDict(SelectionSetID)

                        If Not bElementInnSet Then bElementInnSet = True
                    End If
                Next

                ' A set becomes a c_stoka row only when at least one member link was tagged, so a
                ' set made only of nodes leaves no row. popis keeps the numeric set ID as text.
                If bElementInnSet = True Then
                    dict("nazev") = ElementIdLabelDict(SelectionSetID)
                    dict("popis") = SelectionSetID.ToString
                    tbls.RowAdd(dict)
                End If
            Loop

            reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' nacteni dat k jednotlivym objektum ze SewerGEMS
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainElementID"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <remarks></remarks>
    Private Sub LoadDataOfElementType_Manhole(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        ' A node that is not in BaseNode, is inactive in every active-topology alternative, or has
        ' no geometry yields Nothing and is skipped, so it gets no entry in NodeParentTableDict.
        If p Is Nothing Then Exit Sub

        ' ziskani dat k vypocetnimu uzlu
        Dim bottom As Double = LoadDataOfElementFromTables_GravityNode(dbCon, DomainElementID, AlternativeTypeID)
        Dim rim_elevation As Double = 0
        Dim surf_width As Double = 0
        Dim surf_length As Double = 0
        ' Rim elevation, width and length come back through ByRef arguments and stay 0 when the
        ' element has no GravitySurfaceStructure row. A return value of 1 means a box structure.
        Dim shape_type As Integer = LoadDataOfElementFromTables_GravitySurfaceStructure(dbCon, DomainElementID, AlternativeTypeID, rim_elevation, surf_width, surf_length)
        ' data_source stays -1 unless the optional user-extension table and its MH_Data_Source
        ' column both exist and hold a non-NULL value. The two schema checks run again for each
        ' manhole.
        Dim data_source As Integer = -1

        ' ziskani data_source
        If ContainsTable(dbCon, "Manhole_HMIUserDefinedExtensions_Data") AndAlso _
           ContainsColumn(dbCon, "Manhole_HMIUserDefinedExtensions_Data", "MH_Data_Source") Then
            ' MANHOLE_HMIUSERDEFINEDEXTENSIONS_DATA.MH_DATA_SOURCE
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Manhole_HMIUserDefinedExtensions_Data", DomainElementID, AlternativeTypeID.UserDataExtensions)
            Dim sql As String = String.Format("select MH_Data_Source from Manhole_HMIUserDefinedExtensions_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
            If ReturnedValue IsNot Nothing AndAlso ReturnedValue IsNot DBNull.Value Then
                data_source = CInt(ReturnedValue)
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        ' GetPointFeature may add a suffix to the label to keep it unique. The table name is
        ' recorded under the element ID so that links can later find this node in k_uzel.
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = bottom                                                         ' ulozeni koty dna uzlu
            ' teren is the higher of the rim elevation and the BaseNode ground elevation. With rim
            ' 101.5 m and ground 101.2 m the rim wins; with no surface structure the rim stays 0
            ' and the ground is used.
            row("teren") = IIf(rim_elevation > p.Z, rim_elevation, p.Z)                 ' kota terenu
            ftrk.SubType = 100                                                          ' nastaveni objektu podle jeho typu

            ' Box structures (shape type 1) get c_tvar 2, and every other shape gets c_tvar 1.
            If shape_type = 1 Then      ' pricny rez
                row("c_tvar") = 2
            Else
                row("c_tvar") = 1
            End If

            row("sirka") = surf_width
            row("delka") = surf_length

            ' c_system_odvodneni defaults to 3 and switches to 1 only for data source 2 below.
            row("c_system_odvodneni") = 3

            ' Codes 0 to 3 are written as text, and any other code is stored as its number.
            If data_source > -1 Then
                Select Case data_source
                    Case 0
                        row("data_source") = "Surveys"
                    Case 1
                        row("data_source") = "Plans-Collection"
                    Case 2
                        row("data_source") = "Wastewater"
                        row("c_system_odvodneni") = 1
                    Case 3
                        row("data_source") = "User Added"
                    Case Else
                        row("data_source") = data_source
                End Select
            End If

            row("DATUM") = DateTime.Now
            row("poznamka") = "Manhole"
            row("element_id") = DomainElementID

            ' A note reading CSO, in any letter case, changes the subtype from 100 to 230 after
            ' the defaults are set.
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then
                row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
                If ElementIdNoteDict.Item(DomainElementID).ToUpper.Equals("CSO") Then
                    ftrk.SubType = 230
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same node pipeline as the manhole loader but without the data-source lookup or
    ''' the note-based subtype change, and it writes c_system_odvodneni 2.
    ''' </summary>
    Private Sub LoadDataOfElementType_CatchBasin(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        ' ziskani dat k vypocetnimu uzlu
        Dim bottom As Double = LoadDataOfElementFromTables_GravityNode(dbCon, DomainElementID, AlternativeTypeID)
        Dim rim_elevation As Double = 0
        Dim surf_width As Double = 0
        Dim surf_length As Double = 0
        Dim shape_type As Integer = LoadDataOfElementFromTables_GravitySurfaceStructure(dbCon, DomainElementID, AlternativeTypeID, rim_elevation, surf_width, surf_length)

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = bottom                                                         ' ulozeni koty dna uzlu
            row("teren") = IIf(rim_elevation > p.Z, rim_elevation, p.Z)                 ' kota terenu
            ftrk.SubType = 100                                                          ' nastaveni objektu podle jeho typu

            If shape_type = 1 Then      ' pricny rez
                row("c_tvar") = 2
            Else
                row("c_tvar") = 1
            End If

            row("sirka") = surf_width
            row("delka") = surf_length

            row("c_system_odvodneni") = 2

            row("DATUM") = DateTime.Now
            row("poznamka") = "CatchBasin"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Outfalls take their rim elevation from Outfall_Physical_Data instead of a surface structure,
    ''' and they use fixed 1 m by 1 m dimensions with c_tvar 2 and subtype 300.
    ''' </summary>
    Private Sub LoadDataOfElementType_Outfall(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        ' ziskani dat k vypocetnimu uzlu
        Dim bottom As Double = LoadDataOfElementFromTables_GravityNode(dbCon, DomainElementID, AlternativeTypeID)
        Dim rim_elevation As Double = 0
        Dim sql As String = "select DomainElementID from Outfall where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        ' ExecuteScalar returns Nothing when no row matches. Nothing passes the DBNull test but
        ' converts to 0, so the equality with DomainElementID is what confirms the element really
        ' has a row in the Outfall table.
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Outfall_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_RimElevation from Outfall_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            ' A missing physical row also yields Nothing, which CDbl turns into 0; rim_elevation
            ' then stays 0 and teren falls back to the ground elevation.
            If Not ReturnedValue Is DBNull.Value Then
                rim_elevation = CDbl(ReturnedValue)
                rim_elevation = Math.Round(FeetToMeters * rim_elevation, 3)
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = bottom                                                         ' ulozeni koty dna uzlu
            row("teren") = IIf(rim_elevation > p.Z, rim_elevation, p.Z)                 ' kota terenu
            ftrk.SubType = 300                                                          ' nastaveni objektu podle jeho typu

            row("c_tvar") = 2
            row("sirka") = 1
            row("delka") = 1

            row("c_system_odvodneni") = 3

            row("DATUM") = DateTime.Now
            row("poznamka") = "Outfall"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Creates a k_uzel node whose teren is the ground elevation, with fixed 1 m dimensions; no dno
    ''' is written for this type.
    ''' </summary>
    Private Sub LoadDataOfElementType_PondOutletStructure(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        ' ziskani dat k vypocetnimu uzlu
        Dim sql As String = "select DomainElementID from PondOutletStructure where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjisteni datoveho typu vypustneho objektu nadrze
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "PondOutletStructure_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from PondOutletStructure_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    Dim UpstreamPondID As Integer = Convert.ToInt32(reader("Physical_UpstreamPondID"))
                    Dim PondOutletDataType As Integer = Convert.ToInt32(reader("PondOutletDataType"))
                End If

                reader.Close()
            End If

            ' zjistime ID slozeneho vypustneho objektu
            AlternativeID = GetTheRightAlternativeID(dbCon, "PondOutletStructure_Physical_PondOutletDataType_PondCompositeOutletType", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select PondCompositeOutletType_CompositeOutletStrucuteID from PondOutletStructure_Physical_PondOutletDataType_PondCompositeOutletType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                Dim CompositeOutletStrucuteID As Integer = Convert.ToInt32(ReturnedValue)
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("teren") = p.Z                                          ' kota terenu
            ftrk.SubType = 199                                          ' nastaveni objektu podle jeho typu

            row("c_tvar") = 2
            row("sirka") = 1
            row("delka") = 1

            row("c_system_odvodneni") = 2

            row("DATUM") = DateTime.Now
            row("poznamka") = "PondOutletStructure"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Builds two features from one element: an r_junction point at the invert elevation, and an
    ''' r_cross_section line whose vertices come from the station and elevation arrays. Each
    ''' Elevation value is added to the invert when the vertices are built.
    ''' </summary>
    Private Sub LoadDataOfElementType_CrossSection(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        ' ziskani dat k prikresu
        Dim Station() As Double = Nothing
        Dim Elevation() As Double = Nothing
        Dim dno As Double = 0
        Dim CrosSectionHeight As Double = 0
        Dim CrossSectionType As Integer = 0
        Dim CxDataType As Integer = 0
        Dim IrregularPointCount As Integer = 0
        Dim sql As String = "select DomainElementID from CrossSectionNode where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjisteni typu prikresu
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "CrossSectionNode_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from CrossSectionNode_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    CrossSectionType = Convert.ToInt32(reader("CrossSectionType"))                    ' typ prikresu : 0=data, 1=z map, 2=shodny s kanalem
                    CxDataType = Convert.ToInt32(reader("CxDataType"))                              ' datovy typ prurezu : 0=trapizoid, 1=nepravidelny
                    If CxDataType = 1 Then IrregularPointCount = Convert.ToInt32(reader("IrregularChannelCollectionCount"))   ' pocet bodu tvorici nepravidelny prikres
                    dno = Convert.ToDouble(reader("Physical_InvertElevation"))                      ' invert_elevation - kota dna - na ni jsou referovane vsechny dalsi hodnoty
                    dno = Math.Round(FeetToMeters * dno, 3)
                End If

                reader.Close()
            End If

            ' Only CrossSectionType 0 yields a shape here. Other types leave Station as Nothing
            ' and fall back to the default section further down.
            If CrossSectionType = 0 Then
                If CxDataType = 0 Then      ' CrossSectionNode_Physical_CxDataType_TrapizoidalCxType

                    sql = String.Format("select * from CrossSectionNode_Physical_CxDataType_TrapizoidalCxType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    reader = New SQLiteCommand(sql, dbCon).ExecuteReader
                    If Not reader Is Nothing Then
                        If reader.Read Then
                            ' Five points trace the trapezoid: top left edge, bottom left, bottom
                            ' centre, bottom right, top right edge. With depth 3 ft (0.914 m),
                            ' left slope 2, bottom width 4 ft (1.219 m) and right slope 3, the
                            ' stations are 0, 1.828, 2.4375, 3.047 and 5.789 and the elevations
                            ' 0.914, 0, 0, 0 and 0.914. The slopes are ratios and are not
                            ' unit-converted.
                            ReDim Station(4)
                            ReDim Elevation(4)
                            Dim hloubka As Double = Convert.ToDouble(reader("TrapizoidalCxType_CxChannelDepth"))        ' CxChannelDepth - hloubka prikresu
                            hloubka = Math.Round(FeetToMeters * hloubka, 3)
                            CrosSectionHeight = hloubka

                            Station(0) = 0
                            Elevation(0) = hloubka

                            Dim sklon As Double = Convert.ToDouble(reader("TrapizoidalCxType_CxLeftSideSlope"))         ' CxLeftSideSlope - sklon leve strany horizontal to 1 vertical
                            Station(1) = Station(0) + hloubka * sklon
                            Elevation(1) = 0

                            Dim dno_prikresu As Double = Convert.ToDouble(reader("TrapizoidalCxType_CxBottomWidth"))    ' CxBottomWidth - sirka dna prikresu
                            dno_prikresu = Math.Round(FeetToMeters * dno_prikresu, 3)
                            ' The bottom-centre point is index 2, which
                            ' GetListOfunEdPointFromStationElevationArray later takes as the
                            ' middle vertex, so the junction point sits at the centre of the
                            ' channel bed.
                            Station(2) = Station(1) + dno_prikresu / 2
                            Elevation(2) = 0
                            Station(3) = Station(1) + dno_prikresu
                            Elevation(3) = 0

                            sklon = Convert.ToDouble(reader("TrapizoidalCxType_CxRightSideSlope"))         ' CxRightSideSlope - sklon prave strany horizontal to 1 vertical
                            Station(4) = Station(3) + hloubka * sklon
                            Elevation(4) = Elevation(0)
                        End If

                        reader.Close()
                    End If

                ElseIf CxDataType = 1 Then      ' CrossSectionNode_Physical_CxDataType_IrregChannel

                    Dim n As Integer = IrregularPointCount       ' IrregularChannelCollectionCount - pocet bodu tvorici nepravidelny prikres
                    If n > 0 Then
                        ' nacteni sady bodu
                        sql = String.Format("select * from CrossSectionNode_Physical_IrregularChannelCollection where DomainElementID={0} and AlternativeID={1} order by ItemID", DomainElementID, AlternativeID)
                        Dim IrreguReader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                        If Not IrreguReader Is Nothing Then
                            ' The arrays are sized from the declared point count. If the
                            ' collection table returns fewer rows, the remaining entries stay 0.
                            n += -1
                            ReDim Station(n)
                            ReDim Elevation(n)
                            For ii As Integer = 0 To n
                                If IrreguReader.Read Then
                                    Station(ii) = Convert.ToDouble(IrreguReader("IrregularChannelCollection_Station"))        ' IrregularChannelCollection_Station - station along segment at edge of flow (L)
                                    Station(ii) = Math.Round(FeetToMeters * Station(ii), 3)
                                    Elevation(ii) = Convert.ToDouble(IrreguReader("IrregularChannelCollection_Elevation"))    ' Irregular_Channel_Elevation - elevation along segment at edge of flow (L)
                                    Elevation(ii) = Math.Round(FeetToMeters * Elevation(ii), 3)
                                End If
                            Next
                            IrreguReader.Close()

                            ' The section height is the vertical span of the points; for example,
                            ' elevations 2.1, 0.4 and 1.8 m give 1.7 m, which is added to dno to
                            ' get teren.
                            CrosSectionHeight = Elevation.Max - Elevation.Min
                        End If
                    End If
                End If

            Else        ' prikres shodny s kanalem    CrossSectionNode_Physical_SameAsChannel
                ' nelze ziskat odpovidajici prurez kanalu, nevime jaky prurez zvolit
            End If
        End If

        ' vytvoreni objektu
        p.Z = dno
        ' p.Z was set to the invert just above, so both the junction point and the copy stored in
        ' the centre slot carry dno as their Z.
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "r_junction")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "r_junction")
            ' The three-slot array holds: slot 0, the first vertex of a link whose stop node is
            ' this section; slot 1, the section point itself; slot 2, the last vertex of a link
            ' whose start node is this section. The link loaders fill slots 0 and 2 in the second
            ' pass, and either may stay Nothing.
            If CrossSectionInOutPointsDict Is Nothing Then CrossSectionInOutPointsDict = New Dictionary(Of Integer, unEdPoint())
            Dim inout_points(2) As unEdPoint
            inout_points(1) = New unEdPoint(p)

            CrossSectionInOutPointsDict.Add(DomainElementID, inout_points)

            ' When no profile could be read (no physical row, a non-data section type, or zero
            ' points), a 2 m wide and 2 m deep trapezoid is used: stations 0, 0.5, 1, 1.5, 2 with
            ' elevations 2, 0, 0, 0, 2, giving a height of 2.
            If Station Is Nothing Then
                ' vytvoreni prikresu kdy neni z jakehokoliv duvodu k dispozici skutecny profil. takovy prikres musi byt v budoucnu upraven
                ReDim Station(4)
                ReDim Elevation(4)
                Station(0) = 0
                Elevation(0) = 2
                Station(1) = 0.5
                Elevation(1) = 0
                Station(2) = 1
                Elevation(2) = 0
                Station(3) = 1.5
                Elevation(3) = 0
                Station(4) = 2
                Elevation(4) = 2

                CrosSectionHeight = Elevation.Max - Elevation.Min
            End If

            ftrk.SubType = 2                                                        ' nastaveni objektu podle jeho typu

            Dim row As DataRow = ftrk.DataRow
            row("dno") = dno                                                         ' ulozeni koty dna uzlu
            row("teren") = dno + CrosSectionHeight                                  ' kota terenu
            ' sirka is the last station value; for the trapezoid and the default section this is
            ' the full width, because both start at station 0.
            row("sirka") = Station(Station.Length - 1)

            row("DATUM") = DateTime.Now
            ' AdjustCrossSectionPosition and AddFromToFeatureConnectionsToCrossSection later find
            ' the junction and the line by the same dictionary label, and this column ties the
            ' junction to that ID.
            row("c_r_cross_section") = ftrk.sellaTiaID

            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If

        ' vytvoreni geometrie prikresu
        Dim txy As List(Of unEdPoint) = GetListOfunEdPointFromStationElevationArray(p, Station, Elevation)
        ' The line feature is created even when the junction was not. Its vertices lie along the X
        ' axis through the junction point until AdjustCrossSectionPosition rotates them.
        ftrk = GetLineFeature(DomainElementID, txy, "r_cross_section")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow
            ftrk.SubType = 1                                                        ' nastaveni objektu podle jeho typu

            row("DATUM") = DateTime.Now
            row("description") = "CrossSection"

            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Wet wells take their bottom and rim from the tank operating range rather than from
    ''' GravityNode, and their size from the tank section.
    ''' </summary>
    Private Sub LoadDataOfElementType_WetWell(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        Dim bottom_elevation As Double = 0
        Dim rim_elevation As Double = 0
        Dim width As Double = 0
        Dim length As Double = 0
        Dim OperatingRangeType As Integer = 0
        Dim TankSection As Integer = 0
        Dim sql As String = "select DomainElementID from WetWell where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "WetWell_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from WetWell_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    OperatingRangeType = Convert.ToInt32(reader("OperatingRangeType"))      ' OperatingRangeType - 0 = absolutni vyska, 1 = hladina vztazena k TankBaseElevation

                    ' vypocet minimalni a maximalni vysky
                    If OperatingRangeType = 0 Then
                        ' Range type 0 holds absolute elevations; type 1 holds levels above the
                        ' tank base, so the base is added. With base 100 ft, minimum level 2 ft
                        ' and maximum level 12 ft, the bottom becomes 102 ft = 31.09 m and the rim
                        ' 112 ft = 34.138 m. Any other range type leaves both at 0.
                        bottom_elevation = Convert.ToDouble(reader("Physical_TankMinimumElevation"))
                        rim_elevation = Convert.ToDouble(reader("Physical_TankMaximumElevation"))
                    ElseIf OperatingRangeType = 1 Then
                        Dim base_elevation As Double = Convert.ToDouble(reader("Physical_TankBaseElevation"))
                        bottom_elevation = Convert.ToDouble(reader("Physical_TankMinimumLevel"))
                        bottom_elevation += base_elevation
                        rim_elevation = Convert.ToDouble(reader("Physical_TankMaximumLevel"))
                        rim_elevation += base_elevation
                    End If
                    bottom_elevation = Math.Round(FeetToMeters * bottom_elevation, 3)
                    rim_elevation = Math.Round(FeetToMeters * rim_elevation, 3)

                    ' zjisteni sirky a delky
                    TankSection = Convert.ToInt32(reader("TankSection"))        ' TankSection - kruhova nebo nekruhova nadrz
                    ' A non-circular tank becomes a square of equal area: 100 ft² gives a 10 ft
                    ' side, so both width and length are 3.048 m. Unknown section types fall back
                    ' to the stored constant, which converts to exactly 2.0 m.
                    If TankSection = 0 Then
                        width = Convert.ToDouble(reader("CircularTankSectionType_TankDiameter"))
                    ElseIf TankSection = 1 Then
                        width = Convert.ToDouble(reader("NonCircularTankSectionType_TankAverageArea"))
                        width = Math.Sqrt(width)            ' predpoklada se, ze delka a sirka jsou stejne velike
                    Else
                        width = 6.561679790026246  ' hodnota 2 m v jednotce ft
                    End If
                    width = Math.Round(FeetToMeters * width, 3)
                    length = width
                End If

                reader.Close()
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            ftrk.SubType = 210                                                          ' nastaveni objektu podle jeho typu

            Dim row As DataRow = ftrk.DataRow
            row("dno") = bottom_elevation                                               ' ulozeni koty dna uzlu
            row("teren") = IIf(rim_elevation > p.Z, rim_elevation, p.Z)                 ' kota terenu

            ' Follows the manhole convention: circular tanks get c_tvar 1 and all other shapes get
            ' 2.
            If TankSection = 0 Then
                row("c_tvar") = 1
            Else
                row("c_tvar") = 2
            End If

            row("sirka") = width
            row("delka") = length

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "WetWell"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Pressure junctions use the elevation from PressureJunction_Physical_Data as dno and the
    ''' ground elevation as teren, with fixed 1 m dimensions and subtype 199.
    ''' </summary>
    Private Sub LoadDataOfElementType_PressureJunction(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        Dim invert_elevation As Double = 0
        Dim sql As String = "select DomainElementID from PressureJunction where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "PressureJunction_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_PressureJunctionElevation from PressureJunction_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                invert_elevation = CDbl(ReturnedValue)
                invert_elevation = Math.Round(FeetToMeters * invert_elevation, 3)
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = invert_elevation                                  ' ulozeni koty dna uzlu
            row("teren") = p.Z                         ' kota terenu
            ftrk.SubType = 199                                          ' nastaveni objektu podle jeho typu

            row("c_tvar") = 1
            row("sirka") = 1
            row("delka") = 1

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "PressureJunction"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Transitions take dno from GravityNode, and their length and top from
    ''' JunctionChamber_Physical_Data. delka carries the transition length in metres, and teren is
    ''' the higher of top and ground.
    ''' </summary>
    Private Sub LoadDataOfElementType_Transition(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        ' ziskani dat k vypocetnimu uzlu
        Dim dno As Double = LoadDataOfElementFromTables_GravityNode(dbCon, DomainElementID, AlternativeTypeID)
        Dim TransitionLength As Double = 0
        Dim TopElevation As Double = 0

        Dim sql As String = "select DomainElementID from JunctionChamber where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "JunctionChamber_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from JunctionChamber_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    TransitionLength = Convert.ToDouble(reader("Physical_TransitionLength"))
                    TransitionLength = Math.Round(FeetToMeters * TransitionLength, 3)
                    TopElevation = Convert.ToDouble(reader("Physical_TopElevation"))
                    TopElevation = Math.Round(FeetToMeters * TopElevation, 3)
                End If

                reader.Close()
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = dno                                                ' ulozeni koty dna uzlu
            row("teren") = IIf(TopElevation > p.Z, TopElevation, p.Z)       ' kota terenu
            ftrk.SubType = 199                                              ' nastaveni objektu podle jeho typu

            row("c_tvar") = 2
            row("sirka") = 1
            row("delka") = TransitionLength

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "Transition"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Taps do not use BaseNode: existence, activity and geometry all come from the TapNode tables.
    ''' No ground elevation is read, and p.Z is never assigned here, so dno and teren derive from
    ''' the point's Z plus the elevation offset.
    ''' </summary>
    Private Sub LoadDataOfElementType_Tap(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = Nothing
        Dim HMITopologyReferenceNodeLinkID As Integer = 0
        Dim TapElevationOffset As Double = 0

        Dim sql As String = "select DomainElementID from TapNode where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjistime si, zda je prvek aktivni
            Dim strWhereClause As String = String.Empty
            ' The clause gets " or AlternativeID=a" for each active-topology alternative, and the
            ' leading four characters are cut off below. For [5, 3] the result is "AlternativeID=5
            ' or AlternativeID=3". An empty list makes Substring(4) throw, so ActiveTopology must
            ' hold at least one ID.
            For Each Item As Integer In AlternativeTypeID.ActiveTopology
                strWhereClause += " or AlternativeID=" & Item.ToString
            Next
            strWhereClause = strWhereClause.Substring(4)      ' remove the first " or"
            sql = String.Format("select DomainElementID from TapNode_HMIActiveTopology_Data where HMIActiveTopologyIsActive=1 and DomainElementID={0} and ({1})", DomainElementID, strWhereClause)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
                ' ziskame si data o geometrii a o vyskovem referencnim odkazu na stoku uzlu
                ' Najdeme si vhodne AlternativeID

                Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "TapNode_HmiDataSetGeometry_Data", DomainElementID, AlternativeTypeID.DataSetGeometry)
                sql = String.Format("select HMIGeometry from TapNode_HmiDataSetGeometry_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                ReturnedValue = GetSingleValue(dbCon, sql)
                If Not ReturnedValue Is DBNull.Value Then
                    Dim byarr As Byte() = CType(ReturnedValue, Byte())
                    ' Blob parsing starts at offset 1, skipping the first byte. The integer read
                    ' next is passed over, and the X and Y doubles follow. All reads share iPos,
                    ' so their order must match the blob layout.
                    Dim iPos As Integer = 1
                    Dim PointCount As Integer = GetIntegerFromByteArray(iPos, byarr)
                    p = New unEdPoint

                    p.X = GetDoubleFromByteArray(iPos, byarr)
                    p.X = Math.Round(FeetToMeters * p.X, 3)
                    p.Y = GetDoubleFromByteArray(iPos, byarr)
                    p.Y = Math.Round(FeetToMeters * p.Y, 3)

                    ' vyhledat v tabulce TapNode_HMIDataSetTopology_Data ID vazaneho useku - je to vystupni usek
                    AlternativeID = GetTheRightAlternativeID(dbCon, "TapNode_HMIDataSetTopology_Data", DomainElementID, AlternativeTypeID.DataSetTopology)
                    sql = String.Format("select HMITopologyReferenceNodeLinkID from TapNode_HMIDataSetTopology_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    ReturnedValue = GetSingleValue(dbCon, sql)
                    If Not ReturnedValue Is DBNull.Value Then
                        HMITopologyReferenceNodeLinkID = CType(ReturnedValue, Integer)
                    End If

                    ' zjistime si odskok
                    AlternativeID = GetTheRightAlternativeID(dbCon, "TapNode_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
                    sql = String.Format("select * from TapNode_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                    If Not reader Is Nothing Then
                        If reader.Read Then
                            Dim TapConnectsAt As Integer = Convert.ToInt32(reader("TapConnectsAt"))      ' toto pole se nikde nepouziva

                            TapElevationOffset = Convert.ToDouble(reader("TapElevationOffset"))
                            TapElevationOffset = Math.Round(FeetToMeters * TapElevationOffset, 3)
                        End If

                        reader.Close()
                    End If
                End If
            End If
        End If

        ' A tap that failed any of the checks above has no point and is skipped before any feature
        ' is created.
        If p Is Nothing Then Exit Sub

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = p.Z                                                ' ulozeni koty dna uzlu
            ' teren is the tap point's Z raised by the offset in metres; for example, an offset of
            ' 1.5 ft adds 0.457 m.
            row("teren") = p.Z + TapElevationOffset                         ' kota terenu
            ftrk.SubType = 199                                              ' nastaveni objektu podle jeho typu

            row("c_tvar") = 1
            row("sirka") = 1
            row("delka") = 1

            ' The tap connects to the k_usek feature named by the referenced link's label as it
            ' stands now. If that link ID has no label, the tap gets no ToConnection.
            If ElementIdLabelDict.ContainsKey(HMITopologyReferenceNodeLinkID) Then ftrk.ToConnection = objFactory.GetNewFeatureConnection("k_usek", ElementIdLabelDict.Item(HMITopologyReferenceNodeLinkID), 50)

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "Tap"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Pumps are directed nodes: BaseDirectedNode supplies both the point with its ground elevation
    ''' and the invert, which become teren and dno.
    ''' </summary>
    Private Sub LoadDataOfElementType_Pump(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim dno As Double = 0
        Dim ReferencedPumpDefinitionInvertElevationOn As Double = 0
        Dim ReferencedPumpDefinitionInvertElevationOff As Double = 0
        Dim downstream_link As Integer = 0

        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseDirectedNode(dbCon, DomainElementID, AlternativeTypeID, dno, downstream_link)
        If p Is Nothing Then Exit Sub

        ' zjisteni cerpaci stanice
        Dim sql As String = "select DomainElementID from BasePump where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "BasePump_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_PumpStation from BasePump_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                Dim PumpStation As Integer = CType(ReturnedValue, Integer)
            End If
        End If

        Dim PumpDefinitionID As Integer = 0
        sql = "select DomainElementID from StandardPump where DomainElementID=" & DomainElementID
        ReturnedValue = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "StandardPump_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_PumpDefinitionID from StandardPump_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                PumpDefinitionID = CType(ReturnedValue, Integer)
            End If

            AlternativeID = GetTheRightAlternativeID(dbCon, "StandardPump_Operational_Data", DomainElementID, AlternativeTypeID.Operational)
            sql = String.Format("select * from StandardPump_Operational_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    ' vyhledame si operacni data
                    ReferencedPumpDefinitionInvertElevationOn = Convert.ToDouble(reader("Operational_OnElevation"))
                    ReferencedPumpDefinitionInvertElevationOn = Math.Round(FeetToMeters * ReferencedPumpDefinitionInvertElevationOn, 3)
                    ReferencedPumpDefinitionInvertElevationOff = Convert.ToDouble(reader("Operational_OffElevation"))
                    ReferencedPumpDefinitionInvertElevationOff = Math.Round(FeetToMeters * ReferencedPumpDefinitionInvertElevationOff, 3)
                End If

                reader.Close()
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = dno                                                    ' ulozeni koty dna uzlu
            row("teren") = p.Z                                                  ' kota terenu
            ftrk.SubType = 240                                                  ' nastaveni objektu podle jeho typu

            row("c_tvar") = 2
            row("sirka") = 1
            row("delka") = 1

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "Pump"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Property connections reuse subtype 100 with a 1 m circular footprint and take dno from
    ''' PropertyConnection_Physical_Data.
    ''' </summary>
    Private Sub LoadDataOfElementType_PropertyConnection(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k uzlu
        Dim p As unEdPoint = LoadDataOfElementFromTables_BaseNode(dbCon, DomainElementID, AlternativeTypeID)
        If p Is Nothing Then Exit Sub

        Dim invert_elevation As Double = 0
        Dim sql As String = "select DomainElementID from PropertyConnection where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "PropertyConnection_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_InvertElevation from PropertyConnection_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                invert_elevation = CDbl(ReturnedValue)
                invert_elevation = Math.Round(FeetToMeters * invert_elevation, 3)
            End If
        End If

        ' vytvoreni objektu
        Dim ftrk As sellaTia.TypeLib.IFeature = GetPointFeature(DomainElementID, p, "k_uzel")
        If Not ftrk Is Nothing Then
            ' do pomocneho dictu pro vazbu na vyostrovani vazby pro vkladani useku
            NodeParentTableDict.Add(DomainElementID, "k_uzel")

            Dim row As DataRow = ftrk.DataRow
            row("dno") = invert_elevation                                  ' ulozeni koty dna uzlu
            row("teren") = p.Z                         ' kota terenu
            ftrk.SubType = 100                                          ' nastaveni objektu podle jeho typu

            row("c_tvar") = 1
            row("sirka") = 1
            row("delka") = 1

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "PropertyConnection"
            row("element_id") = DomainElementID

            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub


    ''' <summary>
    ''' vrati bodova data jednotlivych elementu
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainElementID"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadDataOfElementFromTables_BaseNode(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID) As unEdPoint
        ' Returns Nothing unless the element exists in BaseNode, is active in one of the
        ' active-topology alternatives, and has a geometry row; every node loader except Tap and
        ' Pump relies on this gate. Coordinates and ground elevation are converted from feet and
        ' rounded to millimetres, so X = 1000 ft becomes 304.8 m.
        Dim p As unEdPoint = Nothing

        Dim sql As String = "select DomainElementID from BaseNode where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjistime si, zda je prvek aktivni
            Dim strWhereClause As String = String.Empty
            ' Same clause construction as in the tap loader; ActiveTopology must not be empty.
            For Each Item As Integer In AlternativeTypeID.ActiveTopology
                strWhereClause += " or AlternativeID=" & Item.ToString
            Next
            strWhereClause = strWhereClause.Substring(4)      ' remove the first " or"
            sql = String.Format("select DomainElementID from BaseNode_HMIActiveTopology_Data where HMIActiveTopologyIsActive=1 and DomainElementID={0} and ({1})", DomainElementID, strWhereClause)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
                ' ziskame si data o geometrii
                ' Najdeme si vhodne AlternativeID

                Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "BaseNode_HmiDataSetGeometry_Data", DomainElementID, AlternativeTypeID.DataSetGeometry)
                sql = String.Format("select HMIGeometry from BaseNode_HmiDataSetGeometry_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                ReturnedValue = GetSingleValue(dbCon, sql)
                If Not ReturnedValue Is DBNull.Value Then
                    Dim byarr As Byte() = CType(ReturnedValue, Byte())
                    ' Same point blob layout as in the tap loader: one skipped byte, one integer
                    ' read past, then X and Y.
                    Dim iPos As Integer = 1
                    Dim PointCount As Integer = GetIntegerFromByteArray(iPos, byarr)
                    p = New unEdPoint

                    p.X = GetDoubleFromByteArray(iPos, byarr)
                    p.X = Math.Round(FeetToMeters * p.X, 3)
                    p.Y = GetDoubleFromByteArray(iPos, byarr)
                    p.Y = Math.Round(FeetToMeters * p.Y, 3)

                    ' vyhledame kotu terenu
                    AlternativeID = GetTheRightAlternativeID(dbCon, "BaseNode_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
                    sql = String.Format("select Physical_GroundElevation from BaseNode_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    ReturnedValue = GetSingleValue(dbCon, sql)
                    If Not ReturnedValue Is DBNull.Value Then
                        p.Z = CDbl(ReturnedValue)
                        p.Z = Math.Round(FeetToMeters * p.Z, 3)
                    End If
                End If
            End If
        End If

        Return p
    End Function

    Private Function LoadDataOfElementFromTables_GravityNode(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID) As Double
        ' Returns the invert elevation in metres, or 0 when the element has no GravityNode row;
        ' callers write this value straight to dno.
        Dim dno As Double = 0

        Dim sql As String = "select DomainElementID from GravityNode where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "GravityNode_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_InvertElevation from GravityNode_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                dno = CDbl(ReturnedValue)
                dno = Math.Round(FeetToMeters * dno, 3)
            End If
        End If

        Return dno
    End Function

    ''' <summary>
    ''' Uses the same gate as the base-node loader, but reads ground and invert together and also
    ''' returns the downstream link ID through ByRef. The outputs are written only when their rows
    ''' exist, so the caller's defaults survive otherwise.
    ''' </summary>
    Private Function LoadDataOfElementFromTables_BaseDirectedNode(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef invert_elevation As Double, ByRef downstream_link As Integer) As unEdPoint
        ' ziskani dat k uzlu
        Dim p As unEdPoint = Nothing

        Dim sql As String = "select DomainElementID from BaseDirectedNode where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjistime si, zda je prvek aktivni
            Dim strWhereClause As String = String.Empty
            For Each Item As Integer In AlternativeTypeID.ActiveTopology
                strWhereClause += " or AlternativeID=" & Item.ToString
            Next
            strWhereClause = strWhereClause.Substring(4)      ' remove the first " or"
            sql = String.Format("select DomainElementID from BaseDirectedNode_HMIActiveTopology_Data where HMIActiveTopologyIsActive=1 and DomainElementID={0} and ({1})", DomainElementID, strWhereClause)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
                ' ziskame si data o geometrii
                ' Najdeme si vhodne AlternativeID

                Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "BaseDirectedNode_HmiDataSetGeometry_Data", DomainElementID, AlternativeTypeID.DataSetGeometry)
                sql = String.Format("select HMIGeometry from BaseDirectedNode_HmiDataSetGeometry_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                ReturnedValue = GetSingleValue(dbCon, sql)
                If Not ReturnedValue Is DBNull.Value Then
                    Dim byarr As Byte() = CType(ReturnedValue, Byte())
                    Dim iPos As Integer = 1
                    Dim PointCount As Integer = GetIntegerFromByteArray(iPos, byarr)
                    p = New unEdPoint

                    p.X = GetDoubleFromByteArray(iPos, byarr)
                    p.X = Math.Round(FeetToMeters * p.X, 3)
                    p.Y = GetDoubleFromByteArray(iPos, byarr)
                    p.Y = Math.Round(FeetToMeters * p.Y, 3)

                    ' vyhledame kotu terenu a kotu dna
                    AlternativeID = GetTheRightAlternativeID(dbCon, "BaseDirectedNode_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
                    sql = String.Format("select Physical_GroundElevation, Physical_InvertElevation from BaseDirectedNode_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                    If Not reader Is Nothing Then
                        If reader.Read() Then
                            p.Z = Convert.ToDouble(reader("Physical_GroundElevation"))
                            p.Z = Math.Round(FeetToMeters * p.Z, 3)
                            invert_elevation = Convert.ToDouble(reader("Physical_InvertElevation"))
                            invert_elevation = Math.Round(FeetToMeters * invert_elevation, 3)
                        End If

                        reader.Close()
                    End If


                    ' zjisteni napojeni na odtokovy usek
                    AlternativeID = GetTheRightAlternativeID(dbCon, "BaseDirectedNode_HMIDataSetTopology_Data", DomainElementID, AlternativeTypeID.DataSetTopology)
                    sql = String.Format("select HMITopologyDownstreamLinkID from BaseDirectedNode_HMIDataSetTopology_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    ReturnedValue = GetSingleValue(dbCon, sql)
                    If Not ReturnedValue Is DBNull.Value Then downstream_link = CInt(ReturnedValue)
                End If
            End If
        End If

        Return p
    End Function

    Private Function LoadDataOfElementFromTables_GravitySurfaceStructure(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef rim_elevation As Double, ByRef width As Double, ByRef length As Double) As Integer
        ' Returns the GravityStructureType code, 0 by default. Code 1 means a box with its own
        ' width and length; any other value is treated as circular, with length equal to the
        ' diameter, so a 4 ft diameter gives 1.219 m for both.
        Dim shape_type As Integer = 0       ' 0 = Circular, 1 = Box

        Dim sql As String = "select DomainElementID from GravitySurfaceStructure where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "GravitySurfaceStructure_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from GravitySurfaceStructure_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    rim_elevation = Convert.ToDouble(reader("Physical_RimElevation"))
                    rim_elevation = Math.Round(FeetToMeters * rim_elevation, 3)

                    shape_type = Convert.ToInt32(reader("GravityStructureType"))
                    If shape_type = 1 Then  ' box
                        width = Convert.ToDouble(reader("BoxStructureType_Width"))
                        length = Convert.ToDouble(reader("BoxStructureType_Length"))
                    Else
                        width = Convert.ToDouble(reader("CircularStructureType_Diameter"))
                        length = width
                    End If
                    width = Math.Round(FeetToMeters * width, 3)
                    length = Math.Round(FeetToMeters * length, 3)
                End If

                reader.Close()
            End If
        End If

        Return shape_type
    End Function

    Private Sub LoadDataOfElementType_Conduit(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k bazovemu linku
        Dim downstream_id As Integer = -1, upstream_id As Integer = -1, length As Double = 0.0
        ' Conduits combine several tables: BaseLink for geometry, end nodes and length;
        ' GravityLinkBase for material; PhysicalLink for inverts; Conduit_Physical_Data for the
        ' cross-section shape; and optionally the pipe catalog and user extensions. Shapes other
        ' than built-in circles and rectangles are registered in c_profil_nazev under the shape
        ' label.
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BaseLink(dbCon, DomainElementID, AlternativeTypeID, downstream_id, upstream_id, length)
        If txy Is Nothing Then Exit Sub

        ' ziskani dat z tabulky GravityLinkBase
        Dim n As String = String.Empty
        LoadDataOfElementFromTables_GravityLinkBase(dbCon, DomainElementID, AlternativeTypeID, n)

        ' zisk dat z tabulky PhysicalLink
        Dim dno_od As Double = Double.NaN, dno_do As Double = Double.NaN
        ' NaN marks an invert that the model takes from the adjacent node; such values are not
        ' written to vtok or vytok.
        LoadDataOfElementFromTables_PhysicalLink(dbCon, DomainElementID, AlternativeTypeID, dno_od, dno_do)

        ' ziskani dat z hlavni tabulky Conduit
        Dim data_source As Integer = -1
        Dim preusek As Boolean = False
        Dim ConduitType As Integer = 0
        ' ConduitShape starts at 2, the circular branch, so a conduit without a physical row is
        ' named DN0 with a diameter of 0.
        Dim ConduitShape As Integer = 2
        Dim diameter As Double = 0.0
        Dim height As Double = 0.0
        Dim slope_L As Double = 0.0
        Dim slope_P As Double = 0.0
        Dim UserShapeLabel As String = String.Empty
        Dim sql As String = "select DomainElementID from Conduit where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Conduit_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from Conduit_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read() Then
                    preusek = Convert.ToBoolean(reader("Physical_IsDivertedLink"))            ' pokud je True, pak se jedna o preusek
                    Dim DiversionType As Integer = Convert.ToInt32(reader("DiversionType"))   ' udava typ preusku
                    ConduitType = Convert.ToInt32(reader("ConduitType"))                      ' typ profilu - 1 = profil z katalogu (Conduit_Physical_ConduitType_CatalogConduitType)
                    ConduitShape = Convert.ToInt32(reader("ConduitShape"))                    ' urcuje o jaky tvar profilu se jedna

                    ' rozmery profilu
                    If Not reader("ConduitSpan") Is DBNull.Value Then     ' sirka profilu
                        diameter = Convert.ToDouble(reader("ConduitSpan"))
                    Else
                        diameter = 0
                    End If
                    If Not reader("ConduitRise") Is DBNull.Value Then       ' vyska profilu
                        height = Convert.ToDouble(reader("ConduitRise"))
                    Else
                        height = 0
                    End If

                    ' Span and rise are converted as read, with a NULL counting as 0. Individual
                    ' shape cases below may overwrite either value.
                    diameter = Math.Round(FeetToMeters * diameter, 3)
                    height = Math.Round(FeetToMeters * height, 3)

                    Dim numberOfBarrels As Integer = Convert.ToInt32(reader("Physical_NumberOfBarrels"))            ' pocet trub profilu
                    UserShapeLabel = Convert.ToString(reader("Physical_ConduitShapeLabel"))                       ' uzivatelsky popisek tvaru profilu - pouzije se jako nazev profilu

                    ' Each case derives whichever of width and height the shape does not store
                    ' and, for non-standard shapes, builds an outline in c_profil_nazev.
                    ' InsertUserProfile and InsertUserXYProfile take width and height ByRef, so
                    ' the sirka and vyska written later hold whatever those calls leave in
                    ' diameter and height.
                    Select Case ConduitShape
                        Case 0  ' irregular

                            Dim n2 As Integer = Convert.ToInt32(reader("IrregularChannelCollectionCount"))             ' IrregularChannelCollectionCount - pocet bodu tvorici nepravidelny profil
                            If n2 > 0 Then
                                ' nacteni sady bodu
                                sql = String.Format("select * from Conduit_Physical_IrregularChannelCollection where DomainElementID={0} and AlternativeID={1} order by ItemID", DomainElementID, AlternativeID)
                                Dim IrreguReader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                                If Not IrreguReader Is Nothing Then
                                    n2 += -1
                                    ' The arrays are sized from the declared point count, and rows
                                    ' missing from the collection leave zeros.
                                    Dim ManningsN(n2) As Double
                                    Dim Station(n2) As Double
                                    Dim Elevation(n2) As Double
                                    For jj As Integer = 0 To n2
                                        If IrreguReader.Read Then
                                            Station(jj) = Convert.ToDouble(IrreguReader("IrregularChannelCollection_Station"))        ' IrregularChannelCollection_Station - station along segment at edge of flow (L)
                                            Station(jj) = Math.Round(FeetToMeters * Station(jj), 3)
                                            Elevation(jj) = Convert.ToDouble(IrreguReader("IrregularChannelCollection_Elevation"))    ' Irregular_Channel_Elevation - elevation along segment at edge of flow (L)
                                            Elevation(jj) = Math.Round(FeetToMeters * Elevation(jj), 3)
                                            ManningsN(jj) = Convert.ToDouble(IrreguReader("IrregularChannelCollection_ManningsN"))
                                        End If
                                    Next
                                    IrreguReader.Close()

                                    InsertUserXYProfile(UserShapeLabel, Station, Elevation, diameter, height)
                                End If
                            End If

                        Case 1  ' trapeze
                            sql = String.Format("select * from Conduit_Physical_ConduitShape_TrapezoidalChannelType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                            Dim trapReader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                            If trapReader IsNot Nothing And trapReader.Read Then
                                ' The trapezoid's total width is the two side run-outs plus the
                                ' base. With rise 1.0 m, both side slopes 2 and a base of 3 ft
                                ' (0.914 m), the run-outs are 0.5 + 0.5, giving a width of 1.914
                                ' m. slope_L is then reused to carry the base width into
                                ' InsertUserProfile.
                                slope_L = Convert.ToDouble(trapReader("TrapezoidalChannelType_LeftSideSlope"))            ' left side slope
                                slope_P = Convert.ToDouble(trapReader("TrapezoidalChannelType_RightSideSlope"))           ' right side slope

                                ' sirka sikmych casti profilu
                                diameter = height / slope_L + height / slope_P

                                slope_L = Convert.ToDouble(trapReader("TrapezoidalChannelType_BaseWidth"))                        ' TrapezoidalChannelType_BaseWidth - sirka dna
                                slope_L = Math.Round(FeetToMeters * slope_L, 3)

                                ' celkova sirka profilu
                                diameter = diameter + slope_L

                                InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)
                            End If
                            If trapReader IsNot Nothing Then trapReader.Close()

                        Case 2  ' circular
                            ' Circular conduits ignore span and rise, and take both width and
                            ' height from ConduitDiameter.
                            diameter = Convert.ToDouble(reader("ConduitDiameter"))  ' valid only for Circular diameter
                            diameter = Math.Round(FeetToMeters * diameter, 3)
                            height = diameter

                        ' The width is a fixed multiple of the rise, and no outline is inserted
                        ' for this shape.
                        Case 4
                            ' sirka odvozena z vysky profilu
                            diameter = 0.99135 * height

                        Case 5
                            ' tvar elipsy
                            InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)

                        Case 6
                            ' sirka je rovna vysce profilu
                            diameter = height
                            InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)

                        ' A rise of 1.5 m gives a width of 1.0 m.
                        Case 7      ' Horseshoe
                            ' sirka = 2/3 vysky profilu
                            diameter = 0.6666666666666666 * height

                        Case 8
                            ' sirka je rovna vysce profilu
                            diameter = height

                        Case 12
                            ' sirka = 2 x vyska profilu
                            diameter = 2 * height

                        Case 13
                            ' sirka = 0.4 x vyska profilu
                            diameter = 0.4 * height

                        Case 14
                            ' sirka = 1.115 x vyska profilu
                            diameter = 1.115 * height

                        ' The rise is extended by half the span to cover the rounded top. Span 1.2
                        ' m and rise 1.0 m give a height of 1.6 m, and InsertUserProfile builds
                        ' the top arc with radius span / 2.
                        Case 15
                            ' k vysce se pricita polovina sirky
                            height += diameter / 2

                            InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)

                        ' The bottom segment height is r − √(r² − (w/2)²). With r = 1.0 m and w =
                        ' 1.2 m this is 1.0 − 0.8 = 0.2 m, so the total height grows by 0.2 m. A
                        ' radius smaller than half the width gives NaN.
                        Case 16     ' RectangleWithSemicircularBottom - polomer kruhove casti dna
                            sql = String.Format("select RectRoundChannelType_RectBottomRadius from Conduit_Physical_ConduitShape_RectRoundChannelType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                            ReturnedValue = GetSingleValue(dbCon, sql)
                            If Not ReturnedValue Is Nothing Then
                                slope_P = CDbl(ReturnedValue)
                                slope_P = Math.Round(FeetToMeters * slope_P, 3)

                                ' vyska kruhove usece dna
                                slope_L = slope_P - Math.Sqrt(Math.Pow(slope_P, 2) - Math.Pow(diameter / 2, 2))
                                height += slope_L
                                InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)
                            End If

                        ' slope_L carries the triangle height as dV1, and the outline has vertical
                        ' walls down to that height plus one point at the centre bottom.
                        Case 17
                            ' obdelnik s trojuhelnikovym dnem - vyska trojuhelniku
                            sql = String.Format("select RectTriangleChannelType_RectTriangleTriangleHeight from Conduit_Physical_ConduitShape_RectTriangleChannelType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                            ReturnedValue = GetSingleValue(dbCon, sql)
                            If Not ReturnedValue Is Nothing Then
                                slope_L = CDbl(ReturnedValue)
                                slope_L = Math.Round(FeetToMeters * slope_L, 3)
                                InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)
                            End If

                        ' Only the exponent is read in this case, and no outline is added.
                        Case 18
                            ' power channel type
                            sql = String.Format("select PowerChannelType_PowerExponenet from Conduit_Physical_ConduitShape_PowerChannelType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                            ReturnedValue = GetSingleValue(dbCon, sql)
                            If Not ReturnedValue Is Nothing Then slope_L = CDbl(ReturnedValue)

                        Case 20
                            ' trojuhelnikovy profil
                            InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)

                        ' The closed section is given as a width at each elevation and is stored
                        ' as a line-string outline through InsertUserHWProfile.
                        Case 22     ' nepravidelny uzavreny profil - krivka vyska / sirka
                            sql = String.Format("select ElevationWidthCurveCount from Conduit_Physical_ConduitShape_IrregularClosedSectionType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                            ReturnedValue = GetSingleValue(dbCon, sql)
                            If ReturnedValue IsNot DBNull.Value Then
                                Dim poc_i As Integer = CType(ReturnedValue, Integer)
                                If poc_i > 0 Then
                                    ' nacteni sady bodu
                                    sql = String.Format("select * from Conduit_Physical_ElevationWidthCurve where DomainElementID={0} and AlternativeID={1} order by ItemID", DomainElementID, AlternativeID)
                                    Dim IrreguReader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                                    If Not IrreguReader Is Nothing Then
                                        poc_i += -1
                                        Dim vekt_w(poc_i) As Double
                                        Dim vekt_h(poc_i) As Double
                                        For jj As Integer = 0 To poc_i
                                            If IrreguReader.Read Then
                                                vekt_w(jj) = Convert.ToDouble(IrreguReader("ElevationWidthCurve_IrregClosedWidth"))        ' IrregularClosedWidth - Widths for an irregular section.
                                                vekt_w(jj) = Math.Round(FeetToMeters * vekt_w(jj), 3)
                                                vekt_h(jj) = Convert.ToDouble(IrreguReader("ElevationWidthCurve_IrregClosedElevation"))    ' IrregularClosedElevation - Elevations for an irregular section.
                                                vekt_h(jj) = Math.Round(FeetToMeters * vekt_h(jj), 3)
                                            End If
                                        Next
                                        IrreguReader.Close()

                                        InsertUserHWProfile(UserShapeLabel, vekt_w, vekt_h, diameter, height)
                                    End If
                                End If
                            End If

                        ' Arch outlines come from the profile factory, built from span and rise.
                        Case 30 ' Arch_Universal
                            InsertUserProfile(UserShapeLabel, ConduitShape, diameter, height, slope_L, slope_P)
                    End Select
                End If

                reader.Close()
            End If

            If ConduitType = 1 Then     ' zjisteni rozmeru z katalogu profilu - CatalogPipeType_CatalogPipeID je klic do tabulky CatalogConduit, CatalogPipeType_CatalogPipeSize urcuje rozmer v tabulce CatalogConduit_ClassSizeCollection
                ' A catalog pipe overrides the shape data read above: material comes from
                ' CatalogConduit, inside diameter and label from the matching size row, and height
                ' is set equal to the diameter. The pipe ID and the size key must both be present,
                ' otherwise the catalog is skipped.
                Dim CatalogPipeID As Integer = 0
                Dim CatalogPipeSize As String = String.Empty
                AlternativeID = GetTheRightAlternativeID(dbCon, "Conduit_Physical_ConduitType_CatalogConduitType", DomainElementID, AlternativeTypeID.Physical)
                sql = String.Format("select * from Conduit_Physical_ConduitType_CatalogConduitType where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                reader = New SQLiteCommand(sql, dbCon).ExecuteReader
                If Not reader Is Nothing Then
                    If reader.Read Then
                        If Not reader("CatalogPipeType_CatalogPipeID") Is DBNull.Value Then
                            CatalogPipeID = Convert.ToInt32(reader("CatalogPipeType_CatalogPipeID"))
                        Else
                            CatalogPipeID = 0
                        End If
                        If Not reader("CatalogPipeType_CatalogPipeSize") Is DBNull.Value Then
                            CatalogPipeSize = Convert.ToString(reader("CatalogPipeType_CatalogPipeSize"))
                        Else
                            CatalogPipeSize = String.Empty
                        End If
                    End If

                    reader.Close()
                End If

                ' material z tabulky CatalogConduit a rozmer z tabulky CatalogConduit_ClassSizeCollection
                ' (vazba SupportElementID = CatalogPipeType_CatalogPipeID a ClassSizeCollection_Guid = CatalogPipeType_CatalogPipeSize)
                If CatalogPipeID <> 0 AndAlso CatalogPipeSize.Length > 0 Then
                    sql = "select CatalogConduit_Material from CatalogConduit where SupportElementID=" & CatalogPipeID
                    ReturnedValue = GetSingleValue(dbCon, sql)
                    If Not ReturnedValue Is DBNull.Value Then
                        ' The material from GravityLinkBase is replaced by the catalog material.
                        n = CStr(ReturnedValue)     ' material
                    End If

                    ' The size key is a text value, so both keys are bound as parameters rather
                    ' than concatenated.
                    sql = "select * from CatalogConduit_ClassSizeCollection where SupportElementID=@SupportElementID and ClassSizeCollection_Guid=@ClassSizeGuid"
                    Dim catalogCmd As New SQLiteCommand(sql, dbCon)
                    catalogCmd.Parameters.AddWithValue("@SupportElementID", CatalogPipeID)
                    catalogCmd.Parameters.AddWithValue("@ClassSizeGuid", CatalogPipeSize)
                    reader = catalogCmd.ExecuteReader

                    If Not reader Is Nothing Then
                        If reader.Read Then
                            diameter = Convert.ToDouble(reader("ClassSizeCollection_InsideDiameter"))
                            diameter = Math.Round(FeetToMeters * diameter, 3)
                            height = diameter
                            Dim CatalogManningsN As Double = Convert.ToDouble(reader("ClassSizeCollection_ManningsN"))
                            UserShapeLabel = Convert.ToString(reader("ClassSizeCollection_Label"))
                        End If

                        reader.Close()
                    End If
                End If

            End If


            ' zjisteni zdroje dat
            If ContainsTable(dbCon, "Conduit_HMIUserDefinedExtensions_Data") AndAlso _
                ContainsColumn(dbCon, "Conduit_HMIUserDefinedExtensions_Data", "CO_Data_Source") Then
                ' Same optional extension lookup as for manholes; the value stays -1 when the
                ' table, the column or the value is missing.
                AlternativeID = GetTheRightAlternativeID(dbCon, "Conduit_HMIUserDefinedExtensions_Data", DomainElementID, AlternativeTypeID.UserDataExtensions)
                sql = String.Format("select CO_Data_Source from Conduit_HMIUserDefinedExtensions_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                ReturnedValue = GetSingleValue(dbCon, sql)
                If ReturnedValue IsNot Nothing AndAlso ReturnedValue IsNot DBNull.Value Then data_source = CInt(ReturnedValue)
            End If
        End If


        ' vytvorime objekt
        Dim ftrk As sellaTia.TypeLib.IFeature = GetLineFeature(DomainElementID, txy, "k_usek")
        If Not ftrk Is Nothing Then
            ' The language mark chooses between OBD names for CS and RECT names otherwise, for
            ' rectangular profiles.
            Dim LanguageMark As String = unEdImportMain.unEdService.GetLanguageMark()

            ftrk.SubType = 10
            Dim row As DataRow = ftrk.DataRow

            row("delka") = length

            ' The material comes from GravityLinkBase unless the catalog supplied one.
            row("c_material") = n

            ' vtok and vytok are left untouched when the model derives the invert from the
            ' adjacent node.
            If Not Double.IsNaN(dno_od) Then row("vtok") = dno_od
            If Not Double.IsNaN(dno_do) Then row("vytok") = dno_do

            ' Built-in profile names are derived from the dimensions in millimetres: a 0.3 m
            ' circle becomes DN300, a 1.2 × 0.8 m rectangle becomes OBD1200/800 or RECT1200/800,
            ' and a horseshoe 1.5 m high with no width becomes 1000/1500. All other shapes get
            ' type 0 and rely on the shape label.
            If ConduitShape = 2 Then
                row("c_profil_typ") = 1
                row("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * diameter))
            ElseIf ConduitShape = 3 Or ConduitShape = 21 Then
                row("c_profil_typ") = 4
                If LanguageMark.Equals("CS") Then
                    row("c_profil_nazev") = String.Format("OBD{0}/{1}", CInt(1000 * diameter), CInt(1000 * height))
                Else
                    row("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(1000 * diameter), CInt(1000 * height))
                End If
            ElseIf ConduitShape = 7 Then
                If diameter = 0 Then diameter = Math.Round(height * 2 / 3, 3)
                row("c_profil_typ") = 2
                row("c_profil_nazev") = String.Format("{0}/{1}", CInt(1000 * diameter), CInt(1000 * height))
            Else
                row("c_profil_typ") = 0     ' nepravidelny profil
            End If
            ' pokud je UserShapeLabel naplnen, pak budeme v tabulce k_usek tuto hodnotu pouzivat i jako nazev profilu
            If UserShapeLabel.Length > 0 Then row("c_profil_nazev") = UserShapeLabel

            row("sirka") = diameter
            row("vyska") = height

            ' FromConnection points to the link's start node and ToConnection to its stop node,
            ' each found by table and current label. Both nodes must have been created in the node
            ' pass; a missing or -1 ID raises KeyNotFoundException, which ends the whole import in
            ' the caller's Catch.
            ftrk.FromConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(downstream_id), ElementIdLabelDict.Item(downstream_id))
            ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(upstream_id), ElementIdLabelDict.Item(upstream_id))

            ' The drainage system defaults to 3 and becomes 1 for data source 2, or for a note
            ' equal to sanitary in any letter case.
            row("c_system_odvodneni") = 3

            If data_source > -1 Then
                Select Case data_source
                    Case 0
                        row("data_source") = "Surveys"
                    Case 1
                        row("data_source") = "Plans-Collection"
                    Case 2
                        row("data_source") = "Wastewater"
                        row("c_system_odvodneni") = 1
                    Case 3
                        row("data_source") = "User Added"
                    Case Else
                        row("data_source") = data_source
                End Select
            End If

            row("DATUM") = DateTime.Now
            row("poznamka") = String.Format("Conduit ({0})", ConduitShape)
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then
                row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
                If ElementIdNoteDict.Item(DomainElementID).ToLower.Equals("sanitary") Then
                    row("c_system_odvodneni") = 1
                End If
            End If

            ' A diverted conduit gives its start node subtype 230 if that node is a k_uzel
            ' feature, the same subtype that a CSO note gives a manhole.
            If preusek Then
                Dim ftrTmp As sellaTia.TypeLib.IFeature = unEdImportMain.unEdService.Table(NodeParentTableDict.Item(downstream_id)).Feature(ElementIdLabelDict.Item(downstream_id))
                If NodeParentTableDict.Item(downstream_id).Equals("k_uzel") Then
                    ftrTmp.SubType = 230
                End If
            End If

            ' Cross-section slots: a section that is this link's start node receives the last
            ' vertex in slot 2, and a section that is its stop node receives the first vertex in
            ' slot 0. A later link touching the same section overwrites the slot.
            If CrossSectionInOutPointsDict IsNot Nothing Then
                If CrossSectionInOutPointsDict.ContainsKey(downstream_id) Then CrossSectionInOutPointsDict.Item(downstream_id)(2) = New unEdPoint(txy.Item(txy.Count - 1))
                If CrossSectionInOutPointsDict.ContainsKey(upstream_id) Then CrossSectionInOutPointsDict.Item(upstream_id)(0) = New unEdPoint(txy.Item(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Channels become r_reach lines connected to their end nodes. Like conduits, they feed the
    ''' cross-section slots used to orient sections between channels.
    ''' </summary>
    Private Sub LoadDataOfElementType_Channel(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat k linku
        Dim downstream_id As Integer = -1, upstream_id As Integer = -1, length As Double = 0.0
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BaseLink(dbCon, DomainElementID, AlternativeTypeID, downstream_id, upstream_id, length)
        If txy Is Nothing Then Exit Sub

        ' zisk dat z tabulky PhysicalLink
        Dim dno_od As Double = Double.NaN, dno_do As Double = Double.NaN
        LoadDataOfElementFromTables_PhysicalLink(dbCon, DomainElementID, AlternativeTypeID, dno_od, dno_do)

        ' ziskani dat z tabulky Channel_Physical_Data
        Dim sql As String = "select DomainElementID from Channel where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Channel_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from Channel_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                reader.Read()

                reader.Close()
            End If
        End If


        ' vytvorime objekt
        Dim ftrk As sellaTia.TypeLib.IFeature = GetLineFeature(DomainElementID, txy, "r_reach")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow

            ' Same end-node lookup rule as for conduits: both node IDs must be registered, or
            ' KeyNotFoundException ends the import.
            ftrk.FromConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(downstream_id), ElementIdLabelDict.Item(downstream_id))
            ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(upstream_id), ElementIdLabelDict.Item(upstream_id))

            row("DATUM") = DateTime.Now
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)

            If CrossSectionInOutPointsDict IsNot Nothing Then
                If CrossSectionInOutPointsDict.ContainsKey(downstream_id) Then CrossSectionInOutPointsDict.Item(downstream_id)(2) = New unEdPoint(txy.Item(txy.Count - 1))
                If CrossSectionInOutPointsDict.ContainsKey(upstream_id) Then CrossSectionInOutPointsDict.Item(upstream_id)(0) = New unEdPoint(txy.Item(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gutters become k_usek links with subtype 60, a fixed profile name and drainage system 2, and
    ''' they also feed cross-section slots.
    ''' </summary>
    Private Sub LoadDataOfElementType_Gutter(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat z linku
        Dim downstream_id As Integer = -1, upstream_id As Integer = -1, length As Double = 0.0
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BaseLink(dbCon, DomainElementID, AlternativeTypeID, downstream_id, upstream_id, length)
        If txy Is Nothing Then Exit Sub

        ' ziskani dat z tabulky GutterLink_Physical_Data
        Dim sql As String = "select DomainElementID from GutterLink where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "GutterLink_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from GutterLink_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                reader.Read()

                reader.Close()
            End If
        End If


        ' vytvorime objekt
        Dim ftrk As sellaTia.TypeLib.IFeature = GetLineFeature(DomainElementID, txy, "k_usek")
        If Not ftrk Is Nothing Then
            ftrk.SubType = 60

            Dim row As DataRow = ftrk.DataRow

            row("delka") = length

            row("c_profil_typ") = 4
            row("c_profil_nazev") = "Gutter"

            ftrk.FromConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(downstream_id), ElementIdLabelDict.Item(downstream_id))
            ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(upstream_id), ElementIdLabelDict.Item(upstream_id))

            row("c_system_odvodneni") = 2

            row("DATUM") = DateTime.Now
            row("poznamka") = "Gutter"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)

            If CrossSectionInOutPointsDict IsNot Nothing Then
                If CrossSectionInOutPointsDict.ContainsKey(downstream_id) Then CrossSectionInOutPointsDict.Item(downstream_id)(2) = New unEdPoint(txy.Item(txy.Count - 1))
                If CrossSectionInOutPointsDict.ContainsKey(upstream_id) Then CrossSectionInOutPointsDict.Item(upstream_id)(0) = New unEdPoint(txy.Item(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pressure pipes become circular k_usek links with subtype 20, named from their diameter: 0.5
    ''' ft becomes 0.152 m and the name DN152. Unlike conduits, they do not update cross-section
    ''' slots.
    ''' </summary>
    Private Sub LoadDataOfElementType_PressurePipe(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat z linku
        Dim downstream_id As Integer = -1, upstream_id As Integer = -1, length As Double = 0.0
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BaseLink(dbCon, DomainElementID, AlternativeTypeID, downstream_id, upstream_id, length)
        If txy Is Nothing Then Exit Sub

        ' zjisteni prumeru potrubi
        Dim diameter As Double = 0
        Dim sql As String = "select DomainElementID from PressurePipe where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "PressurePipe_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select Physical_PipeDiameter from PressurePipe_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value Then
                diameter = CDbl(ReturnedValue)
                diameter = Math.Round(FeetToMeters * diameter, 3)
            End If
        End If

        ' vytvorime objekt
        Dim ftrk As sellaTia.TypeLib.IFeature = GetLineFeature(DomainElementID, txy, "k_usek")
        If Not ftrk Is Nothing Then
            ftrk.SubType = 20

            Dim row As DataRow = ftrk.DataRow

            row("delka") = length

            row("c_profil_typ") = 1
            row("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * diameter))

            row("sirka") = diameter
            row("vyska") = diameter

            ftrk.FromConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(downstream_id), ElementIdLabelDict.Item(downstream_id))
            ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(upstream_id), ElementIdLabelDict.Item(upstream_id))

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "PressurePipe"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Laterals read inverts, diameter and material from their own LateralLink table instead of the
    ''' PhysicalLink and GravityLinkBase helpers, and become circular k_usek links with subtype 50.
    ''' </summary>
    Private Sub LoadDataOfElementType_Lateral(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' zjisteni dat z linku
        Dim downstream_id As Integer = -1, upstream_id As Integer = -1, length As Double = 0.0
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BaseLink(dbCon, DomainElementID, AlternativeTypeID, downstream_id, upstream_id, length)
        If txy Is Nothing Then Exit Sub

        ' zjisteni dat pripojky
        Dim dno_od As Double = Double.NaN
        Dim dno_do As Double = Double.NaN
        Dim n As String = String.Empty
        Dim diameter As Double = 0.0
        Dim sql As String = "select DomainElementID from LateralLink where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "LateralLink_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from LateralLink_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    Dim SetInvertToUpstream As Boolean = Convert.ToBoolean(reader("Physical_SetInvertToUpstream"))
                    If Not SetInvertToUpstream Then
                        dno_od = Convert.ToDouble(reader("Physical_UpstreamInvert"))
                        dno_od = Math.Round(FeetToMeters * dno_od, 3)
                    End If

                    Dim SetInvertToDownstream As Boolean = Convert.ToBoolean(reader("Physical_SetInvertToDownstream"))
                    If Not SetInvertToDownstream Then
                        dno_do = Convert.ToDouble(reader("Physical_DownstreamInvert"))
                        dno_do = Math.Round(FeetToMeters * dno_do, 3)
                    End If

                    diameter = Convert.ToDouble(reader("Physical_LateralDiameter"))     ' prumer pripojky
                    diameter = Math.Round(FeetToMeters * diameter, 3)
                    n = Convert.ToString(reader("Physical_LateralMaterial"))            ' material potrubi
                End If

                reader.Close()
            End If
        End If

        ' vytvorime objekt
        Dim ftrk As sellaTia.TypeLib.IFeature = GetLineFeature(DomainElementID, txy, "k_usek")
        If Not ftrk Is Nothing Then
            ftrk.SubType = 50

            Dim row As DataRow = ftrk.DataRow

            row("delka") = length

            row("c_material") = n

            If Not Double.IsNaN(dno_od) Then row("vtok") = dno_od
            If Not Double.IsNaN(dno_do) Then row("vytok") = dno_do

            row("c_profil_typ") = 1
            row("c_profil_nazev") = String.Format("DN{0}", CInt(1000 * diameter))

            ' Same end-node lookup rule as for conduits.
            ftrk.FromConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(downstream_id), ElementIdLabelDict.Item(downstream_id))
            ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(upstream_id), ElementIdLabelDict.Item(upstream_id))

            row("c_system_odvodneni") = 1

            row("DATUM") = DateTime.Now
            row("poznamka") = "Lateral"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' ziskani dat o bazovem linku
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainElementID"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <remarks></remarks>
    Private Function LoadDataOfElementFromTables_BaseLink(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef StartNodeID As Integer, ByRef StopNodeID As Integer, ByRef LinkLength As Double) As List(Of unEdPoint)
        ' Returns the polyline in metres, or Nothing if the element is not a BaseLink, is
        ' inactive, or lacks geometry. Start node, stop node and length are returned ByRef and
        ' keep the caller's defaults (-1, -1 and 0) when their rows are missing.
        Dim txy As List(Of unEdPoint) = Nothing

        Dim sql As String = "select DomainElementID from BaseLink where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjistime si, zda je prvek aktivni
            Dim strWhereClause As String = String.Empty
            For Each Item As Integer In AlternativeTypeID.ActiveTopology
                strWhereClause += " or AlternativeID=" & Item.ToString
            Next
            strWhereClause = strWhereClause.Substring(4)      ' remove the first " or"
            sql = String.Format("select DomainElementID from BaseLink_HMIActiveTopology_Data where HMIActiveTopologyIsActive=1 and DomainElementID={0} and ({1})", DomainElementID, strWhereClause)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
                ' ziskame si data o geometrii
                ' Najdeme si vhodne AlternativeID

                Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "BaseLink_HmiDataSetGeometry_Data", DomainElementID, AlternativeTypeID.DataSetGeometry)
                sql = String.Format("select HMIGeometry from BaseLink_HmiDataSetGeometry_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                ReturnedValue = GetSingleValue(dbCon, sql)
                If Not ReturnedValue Is DBNull.Value Then
                    Dim byarr As Byte() = CType(ReturnedValue, Byte())
                    ' A link blob skips one byte and one integer, then holds the point count
                    ' followed by that many X/Y pairs. A count of 0 gives an empty list rather
                    ' than Nothing.
                    Dim iPos As Integer = 1
                    Dim offset As Integer = GetIntegerFromByteArray(iPos, byarr)

                    Dim PointCount As Integer = GetIntegerFromByteArray(iPos, byarr)
                    txy = New List(Of unEdPoint)

                    For ii As Integer = 0 To PointCount - 1
                        Dim p As New unEdPoint

                        p.X = GetDoubleFromByteArray(iPos, byarr)
                        p.X = Math.Round(FeetToMeters * p.X, 3)
                        p.Y = GetDoubleFromByteArray(iPos, byarr)
                        p.Y = Math.Round(FeetToMeters * p.Y, 3)

                        txy.Add(p)
                    Next

                    ' vyhledame si koncove uzly
                    AlternativeID = GetTheRightAlternativeID(dbCon, "BaseLink_HMIDataSetTopology_Data", DomainElementID, AlternativeTypeID.DataSetTopology)
                    sql = String.Format("select * from BaseLink_HMIDataSetTopology_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
                    If Not reader Is Nothing Then
                        If reader.Read Then
                            If Not reader("HMITopologyStartNodeID") Is DBNull.Value Then
                                StartNodeID = Convert.ToInt32(reader("HMITopologyStartNodeID"))
                            End If
                            If Not reader("HMITopologyStopNodeID") Is DBNull.Value Then
                                StopNodeID = Convert.ToInt32(reader("HMITopologyStopNodeID"))
                            End If
                        End If

                        reader.Close()
                    End If

                    ' zjisteni delky linku
                    Dim hasLength As Boolean = False
                    ' When the user-length flag is False, any stored user length is discarded in
                    ' favour of LengthOfPolyline over the converted vertices, so the result is
                    ' already in metres.
                    AlternativeID = GetTheRightAlternativeID(dbCon, "BaseLink_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
                    sql = String.Format("select * from BaseLink_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                    reader = New SQLiteCommand(sql, dbCon).ExecuteReader
                    If Not reader Is Nothing Then
                        If reader.Read Then
                            hasLength = Convert.ToBoolean(reader("Physical_IsUserDefinedLength"))
                            If Not reader("Physical_UserDefinedLength") Is DBNull.Value Then
                                LinkLength = Convert.ToDouble(reader("Physical_UserDefinedLength"))
                                LinkLength = Math.Round(FeetToMeters * LinkLength, 3)
                            End If
                        End If

                        reader.Close()
                    End If
                    If hasLength = False Then       ' pokud neni delka zadana uzivatelem, pocita se delka jako delka linie
                        LinkLength = LengthOfPolyline(txy)
                    End If
                End If
            End If
        End If

        Return txy
    End Function

    Private Function LoadDataOfElementFromTables_GravityLinkBase(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef LinkMaterial As String) As Double
        ' Returns Manning's n and hands the material back ByRef; the material stays as the
        ' caller's empty string when no row exists.
        Dim ManningsN As Double = 0

        Dim sql As String = "select DomainElementID from GravityLinkBase where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "GravityLinkBase_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from GravityLinkBase_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    ManningsN = Convert.ToDouble(reader("Physical_ManningsN"))              ' koeficient drsnosti dle Manninga
                    LinkMaterial = Convert.ToString(reader("Physical_Material"))            ' material potrubi
                End If

                reader.Close()
            End If
        End If

        Return ManningsN
    End Function

    ''' <summary>
    ''' zisk dat z tabulky PhysicalLink
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainElementID"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <param name="UpstreamInvert"></param>
    ''' <param name="DownstreamInvert"></param>
    ''' <remarks></remarks>
    Private Sub LoadDataOfElementFromTables_PhysicalLink(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef UpstreamInvert As Double, ByRef DownstreamInvert As Double)
        ' Each invert is written only when its set-to-node flag is False, so the caller's NaN
        ' survives for inverts that the model takes from the adjacent node. A stored 100 ft
        ' becomes 30.48 m.
        Dim sql As String = "select DomainElementID from PhysicalLink where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "PhysicalLink_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select * from PhysicalLink_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    Dim SetInvertToUpstream As Boolean = Convert.ToBoolean(reader("Physical_SetInvertToUpstream"))
                    If Not SetInvertToUpstream Then
                        UpstreamInvert = Convert.ToDouble(reader("Physical_UpstreamInvert"))
                        UpstreamInvert = Math.Round(FeetToMeters * UpstreamInvert, 3)
                    End If

                    Dim SetInvertToDownstream As Boolean = Convert.ToBoolean(reader("Physical_SetInvertToDownstream"))
                    If Not SetInvertToDownstream Then
                        DownstreamInvert = Convert.ToDouble(reader("Physical_DownstreamInvert"))
                        DownstreamInvert = Math.Round(FeetToMeters * DownstreamInvert, 3)
                    End If
                End If

                reader.Close()
            End If
        End If
    End Sub


    Private Sub LoadDataOfElementType_Catchment(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        ' Catchments become povodi polygons with an area in hectares and imperviousness as a
        ' fraction, connected to their outflow node.
        Dim area As Double = 0

        ' zjisteni dat k plose
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BasePolygon(dbCon, DomainElementID, AlternativeTypeID, area)

        ' zjisteni dat k povodi
        Dim receiving_id As Integer = -1, pervious As Double = 0
        Dim sql As String = "select DomainElementID from Catchment where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Catchment_Hydrologic_Data", DomainElementID, AlternativeTypeID.Hydrology)
            sql = String.Format("select * from Catchment_Hydrologic_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader
            If Not reader Is Nothing Then
                If reader.Read Then
                    ReturnedValue = reader("Hydrologic_OutflowNode")        ' Hydrologic_OutflowNode - uzel, do ktereho odtika voda z povodi
                    ' The outflow node takes precedence, and the receiving node is used when the
                    ' outflow column is NULL.
                    If ReturnedValue Is DBNull.Value Then ReturnedValue = reader("Hydrologic_ReceivingNode")
                    If Not ReturnedValue Is DBNull.Value Then receiving_id = CInt(ReturnedValue)

                    ' When the scaled area is not used, the stored area replaces the geometric
                    ' one: 2.5 acres × 0.404685642 = 1.0117141 ha, rounded to 1.01171.
                    If Not Convert.ToBoolean(reader("Hydrologic_UseScaledArea")) Then       ' Hydrologic_UseScaledArea - priznak pouziti plochy z geometrie
                        area = Convert.ToDouble(reader("Hydrologic_Area"))
                        area = Math.Round(AcresToHectares * area, 5)
                    End If

                    Dim HydrologicMethod As Integer = Convert.ToInt32(reader("RunoffMethodType"))     ' RunoffMethodType - metoda vypoctu odtoku
                    pervious = Convert.ToDouble(reader("EpaSwmmRunoffMethodType_PercentImpervious"))     ' EpaSwmmRunoffMethodType_PercentImpervious - procento nepropustne plochy
                End If

                reader.Close()
            End If
        End If


        Dim ftrk As sellaTia.TypeLib.IFeature = GetPolygonFeature(DomainElementID, txy, "povodi")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow

            row("plocha") = area
            ' The percentage becomes a fraction, so 35 becomes 0.35; a catchment without a
            ' hydrology row gets 0.
            row("kf") = pervious / 100.0#

            ' The connection is added only for a node created in the first pass, so an outflow to
            ' a node that was not imported leaves the catchment unconnected instead of failing.
            If receiving_id > -1 AndAlso NodeParentTableDict.ContainsKey(receiving_id) AndAlso ElementIdLabelDict.ContainsKey(receiving_id) Then ftrk.ToConnection = objFactory.GetNewFeatureConnection(NodeParentTableDict.Item(receiving_id), ElementIdLabelDict.Item(receiving_id))

            row("DATUM") = DateTime.Now
            row("poznamka") = "Catchment"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Ponds become pond polygons that carry only the area.
    ''' </summary>
    Private Sub LoadDataOfElementType_Pond(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        Dim area As Double = 0

        ' zjisteni dat k plose
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BasePolygon(dbCon, DomainElementID, AlternativeTypeID, area)

        ' zjisteni typu objemu nadrze
        Dim sql As String = "select DomainElementID from Pond where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "Pond_Physical_Data", DomainElementID, AlternativeTypeID.Physical)
            sql = String.Format("select VolumeType from Pond_Physical_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
            ReturnedValue = GetSingleValue(dbCon, sql)
            If Not ReturnedValue Is DBNull.Value Then
                Dim VolumeType As Integer = CType(ReturnedValue, Integer)
                ' VolumeType - na zaklade nastaveni parametru se vyuziva tabulka ElevationVolumeCurve nebo Prismatic
            End If
        End If

        Dim ftrk As sellaTia.TypeLib.IFeature = GetPolygonFeature(DomainElementID, txy, "pond")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow

            row("plocha") = area

            row("DATUM") = DateTime.Now
            row("poznamka") = "Pond"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' Pump stations become ps polygons carrying only the area.
    ''' </summary>
    Private Sub LoadDataOfElementType_PumpStation(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        Dim area As Double = 0

        ' zjisteni dat k plose
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BasePolygon(dbCon, DomainElementID, AlternativeTypeID, area)

        Dim ftrk As sellaTia.TypeLib.IFeature = GetPolygonFeature(DomainElementID, txy, "ps")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow

            row("plocha") = area

            row("DATUM") = DateTime.Now
            row("poznamka") = "PumpStation"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' These elements become lid polygons carrying only the area.
    ''' </summary>
    Private Sub LoadDataOfElementType_LowImpactDevelopmentControl(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID)
        Dim area As Double = 0

        ' zjisteni dat k plose
        Dim txy As List(Of unEdPoint) = LoadDataOfElementFromTables_BasePolygon(dbCon, DomainElementID, AlternativeTypeID, area)

        Dim ftrk As sellaTia.TypeLib.IFeature = GetPolygonFeature(DomainElementID, txy, "lid")
        If Not ftrk Is Nothing Then
            Dim row As DataRow = ftrk.DataRow

            row("plocha") = area

            row("DATUM") = DateTime.Now
            row("poznamka") = "LowImpactDevelopmentControl"
            row("element_id") = DomainElementID
            If ElementIdNoteDict.ContainsKey(DomainElementID) Then row("element_notes") = ElementIdNoteDict.Item(DomainElementID)
        End If
    End Sub

    ''' <summary>
    ''' nacteni dat o plose
    ''' </summary>
    ''' <param name="dbCon"></param>
    ''' <param name="DomainElementID"></param>
    ''' <param name="AlternativeTypeID"></param>
    ''' <param name="PolygonArea"></param>
    ''' <remarks></remarks>
    Private Function LoadDataOfElementFromTables_BasePolygon(ByVal dbCon As SQLiteConnection, ByVal DomainElementID As Integer, ByVal AlternativeTypeID As clsAlternativeTypeID, ByRef PolygonArea As Double) As List(Of unEdPoint)
        ' Applies the same existence, activity and geometry gate as the other base loaders. The
        ' area comes from HMIGeometryScaledArea in the same row, converted from acres and rounded
        ' to five decimals.
        Dim txy As List(Of unEdPoint) = Nothing

        Dim sql As String = "select DomainElementID from BasePolygon where DomainElementID=" & DomainElementID
        Dim ReturnedValue As Object = GetSingleValue(dbCon, sql)
        If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
            ' zjistime si, zda je prvek aktivni
            Dim strWhereClause As String = String.Empty
            For Each Item As Integer In AlternativeTypeID.ActiveTopology
                strWhereClause += " or AlternativeID=" & Item.ToString
            Next
            strWhereClause = strWhereClause.Substring(4)      ' remove the first " or"
            sql = String.Format("select DomainElementID from BasePolygon_HMIActiveTopology_Data where HMIActiveTopologyIsActive=1 and DomainElementID={0} and ({1})", DomainElementID, strWhereClause)
            ReturnedValue = GetSingleValue(dbCon, sql)

            If Not ReturnedValue Is DBNull.Value AndAlso CType(ReturnedValue, Integer) = DomainElementID Then
                ' ziskame si data o geometrii a o jeji plose
                ' Najdeme si vhodne AlternativeID
                Dim AlternativeID As Integer = GetTheRightAlternativeID(dbCon, "BasePolygon_HmiDataSetGeometry_Data", DomainElementID, AlternativeTypeID.DataSetGeometry)
                sql = String.Format("select * from BasePolygon_HmiDataSetGeometry_Data where DomainElementID={0} and AlternativeID={1}", DomainElementID, AlternativeID)
                Dim reader As SQLiteDataReader = New SQLiteCommand(sql, dbCon).ExecuteReader

                If Not reader Is Nothing Then
                    If reader.Read Then
                        ReturnedValue = reader("HMIGeometry")
                        PolygonArea = Convert.ToDouble(reader("HMIGeometryScaledArea"))
                        PolygonArea = Math.Round(AcresToHectares * PolygonArea, 5)
                    End If

                    reader.Close()

                    ' zpracovani dat
                    If Not ReturnedValue Is DBNull.Value Then
                        Dim byarr As Byte() = CType(ReturnedValue, Byte())
                        ' A polygon blob skips one byte and two integers, then holds one point
                        ' count followed by its X/Y pairs.
                        Dim iPos As Integer = 1
                        Dim iRet As Integer = GetIntegerFromByteArray(iPos, byarr)
                        iRet = GetIntegerFromByteArray(iPos, byarr)
                        Dim PointCount As Integer = GetIntegerFromByteArray(iPos, byarr)
                        txy = New List(Of unEdPoint)

                        For ii As Integer = 0 To PointCount - 1
                            Dim p As New unEdPoint

                            p.X = GetDoubleFromByteArray(iPos, byarr)
                            p.X = Math.Round(FeetToMeters * p.X, 3)
                            p.Y = GetDoubleFromByteArray(iPos, byarr)
                            p.Y = Math.Round(FeetToMeters * p.Y, 3)

                            txy.Add(p)
                        Next
                    End If
                End If
            End If
        End If

        Return txy
    End Function

    ''' <summary>
    ''' pridani novych sloupcu do tabulek
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateStructureOfTables()
        ' k_uzel
        Dim tbl_node As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_uzel")

        ' Adds the columns the loaders write: element_id and element_notes to all six target
        ' tables, and data_source to k_uzel and k_usek. Each column is added only if missing, so
        ' repeated imports leave the schema unchanged. This must run before the first feature is
        ' created, because the loaders assign these columns by name.
        Dim col As New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_node.DataTable.Columns.Contains(col.ColumnName) Then tbl_node.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        ' Notes and data-source text must fit in 50 characters, the MaxLength that the DataTable
        ' enforces when a value is assigned.
        col.MaxLength = 50
        If Not tbl_node.DataTable.Columns.Contains(col.ColumnName) Then tbl_node.ColumnAdd(col)

        col = New DataColumn("data_source", Type.GetType("System.String"))       ' Data source
        col.AllowDBNull = True
        col.Caption = "DataSource"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_node.DataTable.Columns.Contains(col.ColumnName) Then tbl_node.ColumnAdd(col)


        ' k usek
        Dim tbl_link As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_usek")

        col = New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_link.DataTable.Columns.Contains(col.ColumnName) Then tbl_link.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_link.DataTable.Columns.Contains(col.ColumnName) Then tbl_link.ColumnAdd(col)

        col = New DataColumn("data_source", Type.GetType("System.String"))       ' Data source
        col.AllowDBNull = True
        col.Caption = "DataSource"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_link.DataTable.Columns.Contains(col.ColumnName) Then tbl_link.ColumnAdd(col)


        ' povodi
        Dim tbl_catchment As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("povodi")

        col = New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_catchment.DataTable.Columns.Contains(col.ColumnName) Then tbl_catchment.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_catchment.DataTable.Columns.Contains(col.ColumnName) Then tbl_catchment.ColumnAdd(col)


        ' r_junction
        Dim tbl_crossSectionNode As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("r_junction")

        col = New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_crossSectionNode.DataTable.Columns.Contains(col.ColumnName) Then tbl_crossSectionNode.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_crossSectionNode.DataTable.Columns.Contains(col.ColumnName) Then tbl_crossSectionNode.ColumnAdd(col)


        ' r_cross_section
        Dim tbl_crossSection As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("r_cross_section")

        col = New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_crossSection.DataTable.Columns.Contains(col.ColumnName) Then tbl_crossSection.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_crossSection.DataTable.Columns.Contains(col.ColumnName) Then tbl_crossSection.ColumnAdd(col)


        ' r_reach
        Dim tbl_reach As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("r_reach")

        col = New DataColumn("element_id", Type.GetType("System.Int32"))       ' cislo objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementID"
        col.DefaultValue = DBNull.Value
        If Not tbl_reach.DataTable.Columns.Contains(col.ColumnName) Then tbl_reach.ColumnAdd(col)

        col = New DataColumn("element_notes", Type.GetType("System.String"))       ' poznamka k objektu ve zdrojove databazi
        col.AllowDBNull = True
        col.Caption = "DomainElementNotes"
        col.DefaultValue = DBNull.Value
        col.MaxLength = 50
        If Not tbl_reach.DataTable.Columns.Contains(col.ColumnName) Then tbl_reach.ColumnAdd(col)
    End Sub

    ''' <summary>
    ''' vytvoreni noveho bodoveho objektu
    ''' </summary>
    ''' <param name="DomainElementID"></param>
    ''' <param name="p"></param>
    ''' <param name="TableName"></param>
    ''' <remarks></remarks>
    Private Function GetPointFeature(ByVal DomainElementID As Integer, ByVal p As unEdPoint, ByVal TableName As String) As sellaTia.TypeLib.IFeature
        ' Creates the feature under the element's label, then checks the target table's unedid
        ' column for that label. If it is already taken, the label becomes label_ID both in
        ' ElementIdLabelDict and on the feature. Two manholes labelled MH-1 with IDs 12 and 40 end
        ' up as MH-1 and MH-1_40.
        Dim tbl As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table(TableName)
        Dim ftr As sellaTia.TypeLib.IFeature = unEdImportMain.CreateNewPointFeature(-1, ElementIdLabelDict.Item(DomainElementID), p)

        ' uprava identifikatoru objektu, identifikator musi byt unikatni
        Dim LisOfSelectedIndexes As List(Of Integer) = tbl.SelectIndexes(String.Format("unedid='{0}'", ElementIdLabelDict.Item(DomainElementID).Replace("'", "''")))
        If LisOfSelectedIndexes IsNot Nothing AndAlso LisOfSelectedIndexes.Count > 0 Then
            ' Writing the new label back to the dictionary is what lets links, selection sets and
            ' cross-section placement find the renamed feature later.
            ElementIdLabelDict.Item(DomainElementID) = String.Format("{0}_{1}", ElementIdLabelDict.Item(DomainElementID), DomainElementID)
            ftr.sellaTiaID = ElementIdLabelDict.Item(DomainElementID)
        End If

        ' The feature is added after the check, so the check never sees the new feature itself.
        tbl.FeatureAdd(ftr)

        Return ftr
    End Function

    ''' <summary>
    ''' vytvoreni noveho liniového objektu
    ''' </summary>
    ''' <param name="DomainElementID"></param>
    ''' <param name="pt_list"></param>
    ''' <param name="TableName"></param>
    ''' <remarks></remarks>
    Private Function GetLineFeature(ByVal DomainElementID As Integer, ByVal pt_list As List(Of unEdPoint), ByVal TableName As String) As sellaTia.TypeLib.IFeature
        Dim tbl As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table(TableName)
        ' Same label and uniqueness handling as GetPointFeature, applied to a line built from the
        ' point list.
        Dim ftr As sellaTia.TypeLib.IFeature = unEdImportMain.CreateNewEdgeFeature(-1, ElementIdLabelDict.Item(DomainElementID), pt_list)

        ' uprava identifikatoru objektu, identifikator musi byt unikatni
        Dim LisOfSelectedIndexes As List(Of Integer) = tbl.SelectIndexes(String.Format("unedid='{0}'", ElementIdLabelDict.Item(DomainElementID).Replace("'", "''")))
        If LisOfSelectedIndexes IsNot Nothing AndAlso LisOfSelectedIndexes.Count > 0 Then
            ElementIdLabelDict.Item(DomainElementID) = String.Format("{0}_{1}", ElementIdLabelDict.Item(DomainElementID), DomainElementID)
            ftr.sellaTiaID = ElementIdLabelDict.Item(DomainElementID)
        End If

        tbl.FeatureAdd(ftr)

        Return ftr
    End Function

    Private Function GetPolygonFeature(ByVal DomainElementID As Integer, ByVal pt_list As List(Of unEdPoint), ByVal TableName As String) As sellaTia.TypeLib.IFeature
        Dim tbl As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table(TableName)
        ' Same label and uniqueness handling as GetPointFeature, applied to a region built from
        ' the point list.
        Dim ftr As sellaTia.TypeLib.IFeature = unEdImportMain.CreateNewRegionFeature(-1, ElementIdLabelDict.Item(DomainElementID), pt_list)

        ' uprava identifikatoru objektu, identifikator musi byt unikatni
        Dim LisOfSelectedIndexes As List(Of Integer) = tbl.SelectIndexes(String.Format("unedid='{0}'", ElementIdLabelDict.Item(DomainElementID).Replace("'", "''")))
        If LisOfSelectedIndexes IsNot Nothing AndAlso LisOfSelectedIndexes.Count > 0 Then
            ElementIdLabelDict.Item(DomainElementID) = String.Format("{0}_{1}", ElementIdLabelDict.Item(DomainElementID), DomainElementID)
            ftr.sellaTiaID = ElementIdLabelDict.Item(DomainElementID)
        End If

        tbl.FeatureAdd(ftr)

        Return ftr
    End Function

    ''' <summary>
    ''' prepocet extentu tabulek
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshExtendOfTables()
        ' Recomputes feature extents in k_uzel and k_usek, and writes each table back through the
        ' service's Table property.
        Dim tbl As sellaTia.TypeLib.IFeatureTable

        ' tabulka k_uzel
        With unEdImportMain.unEdService
            tbl = .Table("k_uzel")
            unEdImportMain.RefreshExtendOfFeaturesInTable(tbl)
            .Table("k_uzel") = tbl
        End With

        ' tabulka k_usek
        With unEdImportMain.unEdService
            tbl = .Table("k_usek")
            unEdImportMain.RefreshExtendOfFeaturesInTable(tbl)
            .Table("k_usek") = tbl
        End With
    End Sub

    Private Sub InsertUserProfile(ByVal strProfileID As String, ByVal iProfileShape As Integer, ByRef dWidth As Double, ByRef dHeight As Double, ByVal dV1 As Double, ByVal dV2 As Double)
        ' Produces the outline of a parametric shape as width and height arrays and passes it to
        ' InsertUserXYProfile. The trapezoid, the triangle-bottom rectangle and the triangle are
        ' built by hand, centred on x = 0 with the bottom at 0; the other shapes come from the
        ' shared oProfile factory. An unlisted shape code leaves the arrays as Nothing.
        Dim vekt_w() As Double = Nothing
        Dim vekt_h() As Double = Nothing
        Select Case iProfileShape
            Case 1      ' trapezovy profil
                ' Four points run from top left to top right, with dV1 as the base width. Width
                ' 1.914 m, height 1.0 m and base 0.914 m give x = −0.957, −0.457, 0.457, 0.957 at
                ' heights 1, 0, 0, 1.
                ReDim vekt_w(3)
                ReDim vekt_h(3)
                vekt_w(0) = -1 * (dWidth / 2)
                vekt_h(0) = dHeight
                vekt_w(1) = vekt_w(0) + (dWidth - dV1) / 2
                vekt_h(1) = 0
                vekt_w(2) = vekt_w(1) + dV1
                vekt_h(2) = 0
                vekt_w(3) = dWidth / 2
                vekt_h(3) = dHeight

            Case 5      ' elipsa
                ' Each factory shape is created first and then read back, so the two calls must
                ' stay in this order; GetProfileDefinition fills the empty arrays.
                oProfile.Factory.Create_Ellipse(dWidth, dHeight)
                oProfile.Factory.GetProfileDefinition(vekt_w, vekt_h)

            Case 6      ' podkovovity profil
                oProfile.Factory.Create_Horseshoe_Standard(dWidth)
                oProfile.Factory.GetProfileDefinition(vekt_w, vekt_h)

            Case 15     ' obdelnik s kruhovou useci nahore
                oProfile.Factory.Create_RectangleWithCircleSegmentTop(dWidth, dHeight, dWidth / 2)
                oProfile.Factory.GetProfileDefinition(vekt_w, vekt_h)

            Case 16     ' obdelnik s kruhovou useci dole - dV1 je vyska usece
                oProfile.Factory.Create_RectangleWithCircleSegmentBottom(dWidth, dHeight, dV1)
                oProfile.Factory.GetProfileDefinition(vekt_w, vekt_h)

            Case 17     ' obdelnik s trojuhelnikovym dnem - dV1 je vyska trojuhelniku
                ' Five points: vertical walls from the top down to height dV1, and a single centre
                ' point at 0.
                ReDim vekt_w(4)
                ReDim vekt_h(4)
                vekt_w(0) = -1 * (dWidth / 2)
                vekt_h(0) = dHeight
                vekt_w(1) = -1 * (dWidth / 2)
                vekt_h(1) = dV1
                vekt_w(2) = 0
                vekt_h(2) = 0
                vekt_w(3) = dWidth / 2
                vekt_h(3) = dV1
                vekt_w(4) = dWidth / 2
                vekt_h(4) = dHeight

            Case 20     ' trojuhelnikovy profil

                ReDim vekt_w(2)
                ReDim vekt_h(2)

                vekt_w(0) = -1 * (dWidth / 2)
                vekt_h(0) = dHeight
                vekt_w(1) = 0
                vekt_h(1) = 0
                vekt_w(2) = dWidth / 2
                vekt_h(2) = dHeight

            Case 30     ' Arch Universal
                oProfile.Factory.Create_Arch_Universal(dWidth, dHeight)
                oProfile.Factory.GetProfileDefinition(vekt_w, vekt_h)

        End Select

        ' Width and height are passed ByRef, so the extents computed for the outline flow back
        ' into the caller's diameter and height.
        InsertUserXYProfile(strProfileID, vekt_w, vekt_h, dWidth, dHeight)
    End Sub

    Private Sub InsertUserXYProfile(ByVal strProfileID As String, ByRef dX() As Double, ByRef dY() As Double, ByRef ProfileWidth As Double, ByRef ProfileHeight As Double)
        If dX Is Nothing OrElse dX Is Nothing Then Exit Sub
        ' c_profil_nazev holds one row per profile name, and the outline is stored as a polygon in
        ' well-known binary form.
        Dim tbl As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("c_profil_nazev")

        Dim iSHAPELength As Integer
        Dim SHAPEArray() As Byte
        Dim iPos As Integer
        Dim iNumber As Integer

        'Zjistime si velikost pole pro ulozeni.
        iNumber = 1
        ' Buffer size for a one-ring WKB polygon: 1 byte order + 4 type + 4 ring count = 9, then 4
        ' for the point count and 16 for each X/Y pair. Four points need 9 + 4 + 64 = 77 bytes.
        iSHAPELength = 9 + (4 + (dX.Length * 16))
        ReDim SHAPEArray(iSHAPELength - 1)

        iPos = 0
        SetWKBPolygonToByteArray(dX, dY, iPos, SHAPEArray)
        unEdImportMUP.GetProfileWidthAndHeight(dX, dY, iNumber, ProfileWidth, ProfileHeight)

        Dim strWhere As String = String.Format("nazev='{0}'", strProfileID.Replace("'", "''"))
        Dim rows() As DataRow = tbl.DataTable.Select(strWhere)
        ' An existing profile with the same name is overwritten, so the last conduit carrying a
        ' given label decides the stored shape and size.
        If rows.Length > 0 Then
            rows(0)("popis") = strProfileID
            rows(0)("sirka") = ProfileWidth
            rows(0)("vyska") = ProfileHeight
            rows(0)("SHAPE") = SHAPEArray
        Else
            unEdImportMUP.InsertNewProfile(tbl, strProfileID, strProfileID, ProfileWidth, ProfileHeight, SHAPEArray)
        End If
    End Sub

    Private Sub InsertUserHWProfile(ByVal strProfileID As String, ByRef dW() As Double, ByRef dH() As Double, ByRef ProfileWidth As Double, ByRef ProfileHeight As Double)
        If dW Is Nothing OrElse dW Is Nothing Then Exit Sub
        Dim tbl As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("c_profil_nazev")

        Dim iSHAPELength As Integer
        Dim SHAPEArray() As Byte
        Dim iPos As Integer
        Dim iNumber As Integer

        'Zjistime si velikost pole pro ulozeni.

        iPos = 0
        iNumber = 2
        ' A line string needs a 1 + 4 + 4 = 9 byte header plus 16 bytes per point; five points
        ' give 89 bytes.
        iSHAPELength = 9 + (dW.Length * 16)

        ReDim SHAPEArray(iSHAPELength - 1)
        iPos = 0
        SetWKBLineStringToByteArray(dW, dH, iPos, SHAPEArray)

        unEdImportMUP.GetProfileWidthAndHeight(dW, dH, iNumber, ProfileWidth, ProfileHeight)

        Dim strWhere As String = String.Format("nazev='{0}'", strProfileID.Replace("'", "''"))
        Dim rows() As DataRow = tbl.DataTable.Select(strWhere)
        If rows.Length > 0 Then
            rows(0)("popis") = strProfileID
            rows(0)("sirka") = ProfileWidth
            rows(0)("vyska") = ProfileHeight
            rows(0)("SHAPE") = SHAPEArray
        Else
            unEdImportMUP.InsertNewProfile(tbl, strProfileID, strProfileID, ProfileWidth, ProfileHeight, SHAPEArray)
        End If
    End Sub

    ''' <summary>
    ''' Lays the section out along the X axis through p: each vertex sits at p.X plus its station
    ''' minus the middle station, with Y unchanged and Z raised by its elevation. Returns Nothing
    ''' for an empty or missing station array.
    ''' </summary>
    Private Function GetListOfunEdPointFromStationElevationArray(ByVal p As unEdPoint, ByVal dX() As Double, ByVal dY() As Double) As List(Of unEdPoint)
        ' pokud existuje alespon jeden prvek v souradnicovem poli, pak vytvorime novy seznam bodu
        If dX IsNot Nothing AndAlso dX.Length > 0 Then
            Dim txy As New List(Of unEdPoint)
            ' vytvoreni noveho seznamu bodu s vyuzitim stredoveho bodu objektu
            Dim iMax As Integer = dX.Length - 1
            ' Convert.ToInt32 rounds half to even: 5 points give iMax 4 and middle index 2, 4
            ' points give 1.5 → 2, and 6 points give 2.5 → 2.
            Dim iMiddle As Integer = Convert.ToInt32(iMax / 2)
            For ii As Integer = 0 To iMax
                Dim station_point As New unEdPoint(p)
                ' For the trapezoid example (stations 0 to 5.789, middle 2.4375), the first vertex
                ' lands 2.4375 m left of p and the last 3.352 m to the right.
                station_point.X -= (dX(iMiddle) - dX(ii))
                station_point.Z += dY(ii)

                txy.Add(station_point)
            Next

            Return txy
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' uprava polohy prikresu
    ''' </summary>
    ''' <param name="DomainElementID"></param>
    ''' <remarks></remarks>
    Private Sub AdjustCrossSectionPosition(ByVal DomainElementID As Integer)
        ' Rotates the section line so that it crosses the flow at the junction. Both features are
        ' found by the element's current label, so the junction and the line must share it.
        ' Offsets from the middle vertex are measured first (negative before it) and elevations
        ' are kept, and the middle vertex itself is never moved.
        Dim ftr As sellaTia.TypeLib.IFeature = unEdImportMain.unEdService.Table("r_junction").Feature(ElementIdLabelDict.Item(DomainElementID))
        Dim ftrCrossSection As sellaTia.TypeLib.IFeature = unEdImportMain.unEdService.Table("r_cross_section").Feature(ElementIdLabelDict.Item(DomainElementID))
        Dim txy As List(Of unEdPoint) = ftrCrossSection.GraphicObject.Vertexes
        Dim pt As unEdPoint = Nothing
        Dim iMax As Integer = txy.Count - 1
        Dim iMiddle As Integer = Convert.ToInt32(iMax / 2)   ' the middle point is a reference
        Dim p_dist(iMax) As Double
        Dim p_cotu(iMax) As Double
        For ii As Integer = 0 To iMax
            p_dist(ii) = PointToPointDistance(txy.Item(ii), txy.Item(iMiddle))
            If ii < iMiddle Then p_dist(ii) *= -1
            p_cotu(ii) = txy.Item(ii).Z
        Next
        Dim dAngle As Double = 0.0


        ' When both neighbours are known, the oriented angle at the section point between the
        ' inflow and outflow vertices sets the line's direction. The angle is in degrees, hence
        ' the conversion, and each vertex is placed at its signed distance along that direction.
        If CrossSectionInOutPointsDict.Item(DomainElementID)(0) IsNot Nothing Then
            If CrossSectionInOutPointsDict.Item(DomainElementID)(2) IsNot Nothing Then

                ' existuje vstupni i vystupni bod, pak vytvorime jen prepocet
                dAngle = GetAngleBetweenThreePoints_Oriented(CrossSectionInOutPointsDict.Item(DomainElementID)(0),
                                                             CrossSectionInOutPointsDict.Item(DomainElementID)(1),
                                                             CrossSectionInOutPointsDict.Item(DomainElementID)(2))


                dAngle *= Math.PI / 180

                pt = CrossSectionInOutPointsDict.Item(DomainElementID)(1)

                For ii As Integer = 0 To iMax
                    If ii = iMiddle Then Continue For

                    ' With an angle of 90° and a distance of −2.4375, the vertex goes to (pt.X,
                    ' pt.Y + 2.4375).
                    txy.Item(ii).X = pt.X - (p_dist(ii) * Math.Cos(dAngle))
                    txy.Item(ii).Y = pt.Y - (p_dist(ii) * Math.Sin(dAngle))
                    txy.Item(ii).Z = p_cotu(ii)
                Next
            Else   ' existuje pouze vstupni bod
                ' With only the inflow vertex known, each vertex is placed on the line
                ' perpendicular to the inflow direction through the section point, at its signed
                ' distance.
                For ii As Integer = 0 To iMax
                    If ii = iMiddle Then Continue For

                    pt = GetPointOnPerpendicularLine(CrossSectionInOutPointsDict.Item(DomainElementID)(0),
                                                     CrossSectionInOutPointsDict.Item(DomainElementID)(1),
                                                     p_dist(ii))

                    txy.Item(ii).X = pt.X
                    txy.Item(ii).Y = pt.Y
                    txy.Item(ii).Z = p_cotu(ii)
                Next
            End If
        ElseIf CrossSectionInOutPointsDict.Item(DomainElementID)(2) IsNot Nothing Then   ' existuje pouze vystupni bod
            ' With only the outflow vertex known, the reference point lies on the opposite side of
            ' the section point, so the distances are negated to mirror the inflow-only case.
            For ii As Integer = 0 To iMax
                If ii = iMiddle Then Continue For

                pt = GetPointOnPerpendicularLine(CrossSectionInOutPointsDict.Item(DomainElementID)(2),
                                                 CrossSectionInOutPointsDict.Item(DomainElementID)(1),
                                                 -1 * p_dist(ii))
                txy.Item(ii).X = pt.X
                txy.Item(ii).Y = pt.Y
                txy.Item(ii).Z = p_cotu(ii)
            Next
        End If

        ' With neither neighbour known, the vertices are written back unchanged; otherwise the
        ' moved list replaces the geometry and the extent is recomputed.
        ftrCrossSection.GraphicObject.Vertexes = txy
        ftrCrossSection.GraphicObject.ExtendsRefresh()
    End Sub

    ''' <summary>
    ''' pridani chybejicich FromTo objektu
    ''' </summary>
    ''' <param name="DomainElementID"></param>
    ''' <remarks></remarks>
    Private Sub AddFromToFeatureConnectionsToCrossSection(ByVal DomainElementID As Integer)
        ' Gives the section line end junctions where its connections are missing or invalid. New
        ' r_junction points are placed at the first and last vertex, labelled label_start and
        ' label_end with subtypes 101 and 102, with teren taken from the vertex Z and
        ' c_r_cross_section naming the section.
        Dim ftrCrossSection As sellaTia.TypeLib.IFeature = unEdImportMain.unEdService.Table("r_cross_section").Feature(ElementIdLabelDict.Item(DomainElementID))
        Dim ftr As sellaTia.TypeLib.IFeature = Nothing

        If ftrCrossSection.FromConnection Is Nothing OrElse ftrCrossSection.FromConnection.IsValid = False Then
            ' vytvoreni noveho uzlu
            ftr = unEdImportMain.CreateNewPointFeature(-1, String.Concat(ElementIdLabelDict.Item(DomainElementID), "_start"), ftrCrossSection.GraphicObject.Vertexes.Item(0))
            unEdImportMain.unEdService.Table("r_junction").FeatureAdd(ftr)

            If Not ftr Is Nothing Then
                ftr.SubType = 101
                With ftr.DataRow
                    .Item("teren") = ftrCrossSection.GraphicObject.Vertexes.Item(0).Z
                    .Item("DATUM") = DateTime.Now
                    .Item("c_r_cross_section") = ftrCrossSection.sellaTiaID
                End With

                ' The connection uses the new point's table name and ID, which ties the line to
                ' the junction just added.
                ftrCrossSection.FromConnection = objFactory.GetNewFeatureConnection(ftr.Parent.Name, ftr.sellaTiaID)
            End If
        End If

        If ftrCrossSection.ToConnection Is Nothing OrElse ftrCrossSection.ToConnection.IsValid = False Then
            ' vytvoreni noveho uzlu
            Dim Index As Integer = ftrCrossSection.GraphicObject.Vertexes.Count - 1
            ftr = unEdImportMain.CreateNewPointFeature(-1, String.Concat(ElementIdLabelDict.Item(DomainElementID), "_end"), ftrCrossSection.GraphicObject.Vertexes.Item(Index))
            unEdImportMain.unEdService.Table("r_junction").FeatureAdd(ftr)

            If Not ftr Is Nothing Then
                ftr.SubType = 102
                With ftr.DataRow
                    .Item("teren") = ftrCrossSection.GraphicObject.Vertexes.Item(Index).Z
                    .Item("DATUM") = DateTime.Now
                    .Item("c_r_cross_section") = ftrCrossSection.sellaTiaID
                End With

                ftrCrossSection.ToConnection = objFactory.GetNewFeatureConnection(ftr.Parent.Name, ftr.sellaTiaID)
            End If
        End If
    End Sub

    Private Function GetTheRightAlternativeID(ByVal dbCon As SQLiteConnection, ByVal table_name As String, ByVal domain_element_id As Integer, ByVal ListOfAlternativeID As List(Of Integer)) As Integer
        ' Picks the first alternative in the chain that has a row for this element in the given
        ' table, i.e. the nearest alternative holding data. With chain [5, 3, 1] and rows only
        ' under 3 and 1, it returns 3. A single-entry list is returned without a query, and if no
        ' alternative has a row the first entry comes back, so the caller's query then finds
        ' nothing. The list must not be empty.
        Dim AlternativeID As Integer = ListOfAlternativeID.Item(0)

        If ListOfAlternativeID.Count > 1 Then
            For ii As Integer = 0 To ListOfAlternativeID.Count - 1
                Dim where_clause As String = String.Format("DomainElementID={0} and AlternativeID={1}", domain_element_id, ListOfAlternativeID.Item(ii))
                Dim iNumer As Integer = GetNumerOfRows(dbCon, "DomainElementID", table_name, where_clause)
                If iNumer > 0 Then
                    AlternativeID = ListOfAlternativeID.Item(ii)
                    Exit For
                End If
            Next
        End If

        Return AlternativeID
    End Function

    Private Function GetNumerOfRows(ByVal dbCon As SQLiteConnection, ByVal column_name As String, ByVal table_name As String, ByVal where_clause As String) As Integer
        Dim cmd As New SQLiteCommand(dbCon)
        ' Table, column and filter are spliced into the text; this module's callers pass only
        ' names and numbers it builds itself.
        cmd.CommandText = String.Format("select count({0}) from {1} where {2}", column_name, table_name, where_clause)
        cmd.CommandType = System.Data.CommandType.Text

        Return Convert.ToInt32(cmd.ExecuteScalar)
    End Function

    Private Function ContainsTable(ByVal dbCon As SQLiteConnection, ByVal table_name As String) As Boolean
        ' Reads the full table list from the schema on each call, so a caller inside a per-element
        ' loop repeats that read for every element. The name match is case-sensitive.
        Dim listOfTableName As List(Of String) = GetListOfTables(dbCon)
        If listOfTableName IsNot Nothing AndAlso listOfTableName.Count > 0 AndAlso listOfTableName.Contains(table_name) Then
            Return True
        End If

        Return False
    End Function

    Private Function ContainsColumn(ByVal dbCon As SQLiteConnection, ByVal table_name As String, ByVal column_name As String) As Boolean
        ' Reads the column list of one table from the schema on each call; the name match is
        ' case-sensitive.
        Dim listOfColumnName As List(Of String) = GetListOfColumns(dbCon, table_name)
        If listOfColumnName IsNot Nothing AndAlso listOfColumnName.Count > 0 AndAlso listOfColumnName.Contains(column_name) Then
            Return True
        End If

        Return False
    End Function

    Private Function GetListOfTables(ByVal dbCon As SQLiteConnection) As List(Of String)
        Dim ListOfTablesName As List(Of String) = Nothing
        If dbCon IsNot Nothing Then
            ' One name per row of the Tables schema collection; a Nothing connection gives
            ' Nothing.
            Dim tblTables As DataTable = dbCon.GetSchema(SQLiteMetaDataCollectionNames.Tables)
            If tblTables IsNot Nothing Then
                ListOfTablesName = New List(Of String)
                For Each row As DataRow In tblTables.Rows
                    ListOfTablesName.Add(row("TABLE_NAME").ToString())
                Next
            End If
        End If

        Return ListOfTablesName
    End Function

    Private Function GetListOfColumns(ByVal dbCon As SQLiteConnection, ByVal table_name As String) As List(Of String)
        Dim ListOfTablesName As List(Of String) = Nothing
        If dbCon IsNot Nothing Then
            ' The restriction array filters the Columns collection by table name, which is the
            ' third restriction slot.
            Dim tblTables As DataTable = dbCon.GetSchema(SQLiteMetaDataCollectionNames.Columns, New String() {Nothing, Nothing, table_name, Nothing})
            If tblTables IsNot Nothing Then
                ListOfTablesName = New List(Of String)
                For Each row As DataRow In tblTables.Rows
                    ListOfTablesName.Add(row("COLUMN_NAME").ToString())
                Next
            End If
        End If

        Return ListOfTablesName
    End Function

    ''' <summary>
    ''' pouziti retezce jako SQL prikaz a vraceni odpovedi
    ''' </summary>
    ''' <param name="dbCon">database connection</param>
    ''' <param name="sql">SQL string</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Private Function GetDataTable(ByVal dbCon As SQLiteConnection, ByVal sql As String) As DataTable
        ' Loads the full result into a DataTable. The Using blocks dispose the command and the
        ' reader even if Load throws. Returns Nothing for a Nothing connection.
        Dim dt As DataTable = Nothing

        If dbCon IsNot Nothing Then
            Using cmd As SQLiteCommand = New SQLiteCommand(dbCon)
                cmd.CommandText = sql
                Using reader As SQLiteDataReader = cmd.ExecuteReader
                    dt = New DataTable
                    dt.Load(reader)
                    reader.Close()
                End Using
            End Using
        End If

        Return dt
    End Function

    Private Function GetSingleValue(ByVal dbCon As SQLiteConnection, ByVal sql As String) As Object
        ' Returns the first column of the first row. ExecuteScalar gives Nothing when no row
        ' matches and DBNull.Value for a NULL cell, and the callers treat these two cases
        ' differently.
        Dim cmd As New SQLiteCommand(sql, dbCon)
        If Not cmd Is Nothing Then
            Return cmd.ExecuteScalar
        End If
        Return DBNull.Value
    End Function

    Private Function ExecuteDataBySQL(ByVal dbCon As SQLiteConnection, ByVal sql As String) As Integer
        ' Returns the number of rows changed by the statement.
        Dim affected_rows As Integer = 0
        Using cmd As SQLiteCommand = New SQLiteCommand(dbCon)
            cmd.CommandText = sql
            affected_rows = cmd.ExecuteNonQuery()
        End Using

        Return affected_rows
    End Function

    Private Function UpdateData(ByVal dbCon As SQLiteConnection, ByVal tableName As String, ByVal data As Dictionary(Of String, String), ByVal where As String) As Integer
        ' Builds col = @pN pairs with the values bound as parameters, while the table name, column
        ' names and WHERE text are spliced in. For {a: 1, b: x} and where id=3 the text becomes
        ' "update t set  a = @p0, b = @p1 where id=3;", with the Substring removing the trailing
        ' comma.
        Dim sqlPairs As String = String.Empty
        Dim affected_rows As Integer = 0

        Using cmd As SQLiteCommand = New SQLiteCommand(dbCon)
            If data.Count >= 1 Then
                Dim iParam As Integer = 0
                For Each kvp As KeyValuePair(Of String, String) In data
                    sqlPairs += String.Format(" {0} = @p{1},", kvp.Key.ToString(), iParam)
                    cmd.Parameters.AddWithValue("@p" & iParam.ToString, kvp.Value.ToString())
                    iParam += 1
                Next
                sqlPairs = sqlPairs.Substring(0, sqlPairs.Length - 1)
            End If

            cmd.CommandText = String.Format("update {0} set {1} where {2};", tableName, sqlPairs, where)
            affected_rows = cmd.ExecuteNonQuery()
        End Using

        Return affected_rows
    End Function

    Private Function DeleteData(ByVal dbCon As SQLiteConnection, ByVal tableName As String, ByVal where As String) As Integer
        Return ExecuteDataBySQL(dbCon, String.Format("delete from {0} where {1};", tableName, where))
    End Function

    Private Function InsertData(ByVal dbCon As SQLiteConnection, ByVal tableName As String, ByVal data As Dictionary(Of String, String)) As Integer
        ' The column list and the placeholder list are built in the same order, so @pN lines up
        ' with the Nth key, and Nothing values are bound as empty strings. For keys a and b the
        ' text is "insert into t( a, b) values( @p0, @p1);".
        Dim keys As String = String.Empty
        Dim values As String = String.Empty
        Dim affected_rows As Integer = 0

        Using cmd As SQLiteCommand = New SQLiteCommand(dbCon)
            Dim iParam As Integer = 0
            For Each kvp As KeyValuePair(Of String, String) In data
                keys += String.Format(" {0},", kvp.Key.ToString())
                values += String.Format(" @p{0},", iParam)
                cmd.Parameters.AddWithValue("@p" & iParam.ToString, If(kvp.Value, String.Empty))
                iParam += 1
            Next
            keys = keys.Substring(0, keys.Length - 1)
            values = values.Substring(0, values.Length - 1)

            cmd.CommandText = String.Format("insert into {0}({1}) values({2});", tableName, keys, values)
            affected_rows = cmd.ExecuteNonQuery()
        End Using

        Return affected_rows
    End Function

    Private Function ClearTable(ByVal dbCon As SQLiteConnection, ByVal tableName As String) As Boolean
        ' Returns True only if at least one row was deleted, so an already empty table reports
        ' False.
        Return ExecuteDataBySQL(dbCon, String.Format("delete from {0};", tableName)) <> 0
    End Function

    Private Function ClearDB(ByVal dbCon As SQLiteConnection) As Boolean
        ' Deletes every row of every table in the schema. The result turns False for any table
        ' that reports nothing deleted, including tables that were already empty, but the loop
        ' still clears the remaining tables.
        Dim res As Boolean = True
        Dim arrTableNames As List(Of String) = GetListOfTables(dbCon)
        If arrTableNames IsNot Nothing AndAlso arrTableNames.Count > 0 Then
            For ii As Integer = 0 To arrTableNames.Count - 1
                If Not ClearTable(dbCon, arrTableNames(ii)) Then res = False
            Next
        End If

        Return res
    End Function
#End Region

End Module
