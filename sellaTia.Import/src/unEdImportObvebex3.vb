' Imports a sewer network from an OLE DB source into the editor's feature tables: materials,
' cross-section profiles, manholes, pipes, three kinds of node-to-node structures, and catchments.
' OpenObvebex3File takes each target table from unEdService, runs the loaders in a fixed order,
' and then assigns every table back. Pipes, structures and catchments attach to manholes by
' looking names up in k_uzel, so nodes must be loaded before them. Pipe loading can add new rows
' to the material table loaded earlier. Each loader logs its own exceptions through
' GlobalWriteError and returns, so a failed stage keeps the rows it already added and the later
' stages still run.
Imports System.Data.OleDb
Imports sellaTia.TypeLib

''' <summary>
''' Has no fields. Each stage gets the connection and the tables it reads or edits as parameters, so
''' all shared state lives in those table objects.
''' </summary>
Module unEdImportObvebex3

    ''' <summary>
    ''' Entry point for one import. pszFilename goes only to GetOleDBConnection. If that returns
    ''' Nothing, no loader runs and no table is assigned back. The connection is closed in the
    ''' Finally block on every path.
    ''' </summary>
    Public Sub OpenObvebex3File(ByVal pszFilename As String)
        Dim dbCon As OleDbConnection = Nothing
        Try
            ' All nine tables are fetched before the connection is opened. The loaders edit these
            ' same objects and the objects are assigned back at step 7, so no stage needs to fetch
            ' a table again.
            Dim sTableMaterial As IFeatureTable = unEdService.Table("c_material")
            Dim sTableProfil As IFeatureTable = unEdService.Table("c_profil_nazev")
            Dim sTableProfilType As IFeatureTable = unEdService.Table("c_profil_typ")
            Dim sTableUzel As IFeatureTable = unEdService.Table("k_uzel")
            Dim sTableUsek As IFeatureTable = unEdService.Table("k_usek")
            Dim sTableCerpadlo As IFeatureTable = unEdService.Table("k_cerpadlo")
            Dim sTablePreliv As IFeatureTable = unEdService.Table("k_preliv")
            Dim sTableOtvor As IFeatureTable = unEdService.Table("k_otvor")
            Dim sTablePovodi As IFeatureTable = unEdService.Table("povodi")

            ' When this is Nothing the whole body is skipped silently, and no status or error is
            ' reported from this method.
            dbCon = unEdImportObvebex4.GetOleDBConnection(pszFilename)
            If dbCon IsNot Nothing Then
                '1: Load material table
                LoadMaterialTable(dbCon, sTableMaterial)

                '2: Load profile table
                LoadProfileTable(dbCon, sTableProfil, sTableProfilType)

                '3: Load node table
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))
                ' Must run before LoadLinkTable, LoadObjectTable and LoadCatchmentTable, because
                ' all three resolve their end nodes against the features this call adds to
                ' sTableUzel.
                LoadNodeTable(dbCon, sTableUzel)

                '4: Load links
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))
                ' The material table is passed again because pipes that name a material missing
                ' from it get a new material row added here.
                LoadLinkTable(dbCon, sTableUsek, sTableUzel, sTableProfil, sTableProfilType, sTableMaterial)

                '5: Load objects - services, pumps, spillways
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_structures_table"))
                ' The number picks the q_objekty rows with that typ value. Each call writes to a
                ' different target table but reads the same node table for end points. The three
                ' calls use the values 3, 4 and 5 for the weir, pump and orifice tables.
                LoadObjectTable(dbCon, sTablePreliv, sTableUzel, 3)
                LoadObjectTable(dbCon, sTableCerpadlo, sTableUzel, 4)
                LoadObjectTable(dbCon, sTableOtvor, sTableUzel, 5)

                '6:Import catchment data
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_catchments_table"))
                ' Catchments come last because they link to a manhole found through the pipe rows
                ' of the same source.
                LoadCatchmentTable(dbCon, sTablePovodi, sTableUzel)

                '7: Saving tables state in unEd
                unEdService.Table("c_material") = sTableMaterial
                ' Assigned back only when the connection opened. An exception that escapes to the
                ' Catch below also skips this write-back, although the loaders normally catch
                ' their own.
                unEdService.Table("c_profil_typ") = sTableProfilType
                unEdService.Table("c_profil_nazev") = sTableProfil
                unEdService.Table("k_uzel") = sTableUzel
                unEdService.Table("k_usek") = sTableUsek
                unEdService.Table("k_cerpadlo") = sTableCerpadlo
                unEdService.Table("k_preliv") = sTablePreliv
                unEdService.Table("k_otvor") = sTableOtvor
                unEdService.Table("povodi") = sTablePovodi
            End If

        Catch ex As Exception
            ' The error is logged and not rethrown, so the caller gets no sign that the import
            ' stopped part way.
            GlobalWriteError("unEdImportObvebex3:OpenObvebex3File", ex)
        Finally
            ' Runs after both success and failure, so the connection never stays open when this
            ' method returns.
            If Not dbCon Is Nothing Then
                dbCon.Close()
                dbCon.Dispose()
                dbCon = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies source materials, sorted by id, into c_material. A material is matched by its name
    ''' (nazev): a name already present is skipped, and a new name is added with its short code and
    ''' two coefficients. Rows with a null or empty name are ignored.
    ''' </summary>
    Private Sub LoadMaterialTable(ByVal dbCon As OleDbConnection, ByRef sTableMaterial As IFeatureTable)
        Try
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM material order by id")
            Dim iCount As Integer = 0
            Dim iProgress As Integer = 0

            If dt.Rows.Count > 0 Then
                iCount = dt.Rows.Count - 1
                iProgress = 0
                unEdService.ProgressValue(iProgress)
                For iRow As Integer = 0 To iCount
                    '100*iRow/iCount = iProgress
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If

                    ' A DBNull check is done by comparing types, and then empty text is rejected
                    ' too. Both must pass before the name is used as the material key.
                    If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("nazev").GetType(), GetType(System.DBNull))) AndAlso _
                        dt.Rows(iRow).Item("nazev").ToString().Length > 0 Then
                        ' Duplicate names within the source are handled as well. The first
                        ' occurrence is added to sTableMaterial, and DataTable.Select in
                        ' MaterialAlreadyExists then finds it for the later ones.
                        Dim MaterialID As String = dt.Rows(iRow).Item("nazev").ToString()

                        'Test if material already exist
                        If MaterialAlreadyExists(sTableMaterial, MaterialID) = False Then
                            'Insert of new material
                            Dim k As Double
                            Dim n As Double
                            ' Default short code: the first two characters of the name. For
                            ' example, "beton" becomes "be". Math.Min keeps Substring in range for
                            ' one-character names: "B" stays "B". A non-null znacka column
                            ' replaces this default.
                            Dim znacka As String = MaterialID.ToString().Substring(0, Math.Min(2, MaterialID.Length))
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("znacka").GetType(), GetType(System.DBNull))) Then
                                znacka = CStr(dt.Rows(iRow).Item("znacka"))
                            End If

                            ' n_Colebrook is stored as k and n_Manning as n. When a column is
                            ' null, the fixed fallback values are used. LoadLinkTable uses the
                            ' same two values for materials it creates.
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("n_Colebrook").GetType(), GetType(System.DBNull))) Then
                                k = CDbl(dt.Rows(iRow).Item("n_Colebrook"))
                            Else
                                k = 0.000001
                            End If

                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("n_Manning").GetType(), GetType(System.DBNull))) Then
                                n = CDbl(dt.Rows(iRow).Item("n_Manning"))
                            Else
                                n = 100.0
                            End If
                            InsertNewMaterial(sTableMaterial, MaterialID, znacka, k, n)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadMaterialTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when any c_material row has this exact nazev. Single quotes are doubled for the
    ''' DataTable.Select expression, so O'Neil becomes nazev='O''Neil'. On an exception it logs and
    ''' returns False, and the caller then goes on to insert.
    ''' </summary>
    Private Function MaterialAlreadyExists(ByVal sTableMaterial As IFeatureTable, ByVal MaterialID As String) As Boolean
        Try
            Dim sWhereClause As String = String.Format("nazev='{0}'", Replace(MaterialID, "'", "''"))
            Dim DataRows() As DataRow = sTableMaterial.DataTable.Select(sWhereClause)
            If DataRows.Length > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:MaterialAlreadyExists", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds the row straight to the underlying DataTable and does not use FeatureAdd. The parameter
    ''' is ByRef, but the table object itself is never replaced.
    ''' </summary>
    Private Sub InsertNewMaterial(ByRef sTableMaterial As IFeatureTable, ByVal nazev As String, ByVal znacka As String, ByVal k As Double, ByVal n As Double)
        Try
            Dim NewRow As DataRow = sTableMaterial.DataTable.NewRow
            NewRow.Item("nazev") = nazev
            NewRow.Item("znacka") = znacka
            NewRow.Item("k") = k
            NewRow.Item("n") = n
            sTableMaterial.DataTable.Rows.Add(NewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:InsertNewMaterial", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Imports the profile shapes whose typ is above 3, in id order. It first makes sure a
    ''' profile-type row with hodnota 0 exists. Then, for each named profile not yet in
    ''' c_profil_nazev, it reads its vertices from profily_definice, encodes them as WKB, measures
    ''' width and height, and inserts the profile.
    ''' </summary>
    Private Sub LoadProfileTable(ByVal dbCon As OleDbConnection, ByRef sTableProfil As IFeatureTable, ByRef sTableProfilType As IFeatureTable)
        Try
            ' The whole profily table is read, then filtered and sorted in memory by
            ' DataTable.Select. If no row has typ above 3, the type row is not created either.
            Dim DataRows As DataRow() = GetDataTable(dbCon, "SELECT * FROM profily").Select("typ>3", "id")
            If (Not DataRows Is Nothing) AndAlso DataRows.Count > 0 Then
                ' Only hodnota 0 is checked and inserted, and it is labelled with the localized
                ' text for the user type. Running the import again does not add a second row.
                Dim UserProfileTypeID As Integer = 0

                'Insert user defined profile type value
                If ProfileTypeAlreadyExists(sTableProfilType, UserProfileTypeID) = False Then
                    InsertNewProfileType(sTableProfilType, UserProfileTypeID, unEdService.GetLanguageCorrectTextOfItem("unEd.Import.user_type"))
                End If

                Dim iCount As Integer = 0
                Dim iProgress As Integer = 0

                iCount = DataRows.Count - 1
                iProgress = 0
                unEdService.ProgressValue(iProgress)
                For iRow As Integer = 0 To iCount
                    '100*iRow/iCount = iProgress
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If
                    If (Not Object.ReferenceEquals(DataRows(iRow).Item("nazev").GetType(), GetType(System.DBNull))) AndAlso _
                        DataRows(iRow).Item("nazev").ToString().Length > 0 Then
                        Dim CrsID As String = DataRows(iRow).Item("nazev").ToString()
                        Dim width As Double = 0
                        Dim height As Double = 0

                        'Test if profile already exist
                        If ProfileAlreadyExists(sTableProfil, CrsID, width, height) = False Then
                            'Insert of new profile
                            Dim iProfileID As Integer = CInt(DataRows(iRow).Item("id"))
                            Dim Popis As String = CrsID
                            If (Not Object.ReferenceEquals(DataRows(iRow).Item("popis").GetType(), GetType(System.DBNull))) AndAlso _
                                DataRows(iRow).Item("popis").ToString().Length > 0 Then
                                Popis = DataRows(iRow).Item("popis").ToString()
                            End If

                            ' Stays empty when the profile has no vertex rows or its data_typ is
                            ' above 2. InsertNewProfile then leaves SHAPE unset, and width and
                            ' height remain 0.
                            Dim byteShape() As Byte = New Byte() {}
                            ' A data_typ below 1 is treated as 2, so such profiles are encoded as
                            ' a line string. A value of 1 gives a polygon.
                            Dim iDataRecordType As Integer = CInt(DataRows(iRow).Item("data_typ"))
                            If iDataRecordType < 1 Then
                                iDataRecordType = 2
                            End If

                            ' profily_definice is queried again for every profile. The vertex rows
                            ' are then filtered by id_profil and sorted by poradi in memory, so
                            ' point order follows poradi.
                            Dim c_DataRows As DataRow() = GetDataTable(dbCon, "select * from profily_definice").Select(String.Format("id_profil={0}", iProfileID), "poradi")

                            If (Not c_DataRows Is Nothing) AndAlso c_DataRows.Count > 0 Then
                                Dim niCount As Integer = c_DataRows.Count - 1
                                ' In VB, Dim x(niCount) declares niCount + 1 elements, one for
                                ' each vertex row.
                                Dim x(niCount) As Double
                                Dim y(niCount) As Double

                                For niRow As Integer = 0 To niCount
                                    x(niRow) = CDbl(c_DataRows(niRow).Item("x"))
                                    y(niRow) = CDbl(c_DataRows(niRow).Item("y"))
                                Next
                                Dim pos As Integer = 0
                                If iDataRecordType = 1 Then
                                    '[enddegian] - WKBPolygon = 9+(4+NumInteriorRings*16)+NumExteriorRing*16)
                                    Dim ByteArrayLength As Integer = (9 + (4 + x.Length * 16))
                                    ReDim byteShape(ByteArrayLength - 1)
                                    pos = 0
                                    unEdImportMain.SetWKBPolygonToByteArray(x, y, pos, byteShape)
                                ElseIf iDataRecordType = 2 Then
                                    '[enddegian] - WKBLineString = 9+(NumPoints*16)
                                    Dim ByteArrayLength As Integer = (9 + (x.Length * 16))
                                    ReDim byteShape(ByteArrayLength - 1)
                                    pos = 0
                                    unEdImportMain.SetWKBLineStringToByteArray(x, y, pos, byteShape)
                                End If

                                ' Called only when vertices exist. Its width rule depends on
                                ' iDataRecordType, which is why the adjusted value (below 1
                                ' becomes 2) is passed in.
                                GetProfileWidthAndHeight(x, y, iDataRecordType, width, height)
                            End If
                            InsertNewProfile(sTableProfil, CrsID, Popis, width, height, byteShape)
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadProfileTable", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up by nazev with quotes doubled. When a row matches, width and height are overwritten
    ''' from its sirka and vyska unless those columns are null, and the function returns True. On no
    ''' match or on an error it returns False and the ByRef values are left unchanged.
    ''' </summary>
    Private Function ProfileAlreadyExists(ByRef sTableProfil As IFeatureTable, ByVal CrsID As String, _
                                          ByRef width As Double, ByRef height As Double) As Boolean
        Try
            Dim sWhereClause As String = String.Format("nazev='{0}'", Replace(CrsID, "'", "''"))
            Dim DataRows() As DataRow = sTableProfil.DataTable.Select(sWhereClause)
            If DataRows.Length > 0 Then
                If Not Object.ReferenceEquals(DataRows(0).Item("sirka").GetType(), GetType(System.DBNull)) Then
                    width = CDbl(DataRows(0).Item("sirka"))
                End If

                If Not Object.ReferenceEquals(DataRows(0).Item("vyska").GetType(), GetType(System.DBNull)) Then
                    height = CDbl(DataRows(0).Item("vyska"))
                End If
                Return True
            End If
            Return False
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:ProfileAlreadyExists", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds the profile row to the DataTable. An empty byte_array leaves SHAPE at the column's
    ''' default rather than storing a zero-length value.
    ''' </summary>
    Private Sub InsertNewProfile(ByRef sTableProfil As IFeatureTable, ByVal nazev As String, ByVal popis As String, _
                                 ByVal sirka As Double, ByVal vyska As Double, ByVal byte_array() As Byte)
        Try
            Dim NewRow As DataRow = sTableProfil.DataTable.NewRow
            NewRow.Item("nazev") = nazev
            NewRow.Item("popis") = popis
            NewRow.Item("sirka") = sirka
            NewRow.Item("vyska") = vyska
            If byte_array.Length > 0 Then
                NewRow.Item("SHAPE") = byte_array
            End If
            sTableProfil.DataTable.Rows.Add(NewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:InsertNewProfile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' hodnota is compared as a number, so the ID is formatted without quotes. On an error it
    ''' returns False.
    ''' </summary>
    Private Function ProfileTypeAlreadyExists(ByVal sTableProfilType As IFeatureTable, ByVal ProfileTypeID As Integer) As Boolean
        Try
            Dim sWhereClause As String = String.Format("hodnota={0}", ProfileTypeID)
            Dim DataRows() As DataRow = sTableProfilType.DataTable.Select(sWhereClause)
            If DataRows.Length > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:ProfileTypeAlreadyExists", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds one profile-type row directly to the DataTable with the given value and label.
    ''' </summary>
    Private Sub InsertNewProfileType(ByRef sTableProfilType As IFeatureTable, ByVal hodnota As Integer, ByVal nazev As String)
        Try
            Dim NewRow As DataRow = sTableProfilType.DataTable.NewRow
            NewRow.Item("hodnota") = hodnota
            NewRow.Item("nazev") = nazev
            sTableProfilType.DataTable.Rows.Add(NewRow)
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:InsertNewProfileType", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Measures a profile from its vertices. Height is always maxY minus minY. Width is maxX minus
    ''' minX for record type 1 and just maxX for type 2, and it is left unchanged for other types. y
    ''' must hold at least as many items as x, because both loops use x's length.
    ''' </summary>
    Private Sub GetProfileWidthAndHeight(ByVal x() As Double, ByVal y() As Double, ByVal data_record_type As Integer, ByRef width As Double, ByRef height As Double)
        Try
            ' An empty vertex list leaves both width and height as the caller passed them in.
            If x.Length > 0 Then
                Dim minX As Double = x(0)
                Dim maxX As Double = x(0)

                Dim iCount As Integer = x.Length - 1

                For i As Integer = 0 To iCount
                    If minX > x(i) Then
                        minX = x(i)
                    End If

                    If maxX < x(i) Then
                        maxX = x(i)
                    End If
                Next

                ' Example for a polygon: x = {-0.5, 0.5, 0.5, -0.5} gives width 1.0. For a line
                ' string, x = {0, 0.3, 0.5} gives width 0.5, which is the largest x and does not
                ' subtract the smallest.
                If data_record_type = 1 Then
                    width = maxX - minX
                ElseIf data_record_type = 2 Then
                    width = maxX
                End If

                Dim minY As Double = y(0)
                Dim maxY As Double = y(0)

                For i As Integer = 0 To iCount
                    If minY > y(i) Then
                        minY = y(i)
                    End If

                    If maxY < y(i) Then
                        maxY = y(i)
                    End If
                Next

                height = maxY - minY
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:GetProfileWidthAndHeight", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one point feature in k_uzel for each sachty row that has both x and y. It then fills
    ''' the feature's elevations, subtype, note, system type and change time from that row. Rows
    ''' missing either coordinate are skipped without a message.
    ''' </summary>
    Private Sub LoadNodeTable(ByVal dbCon As OleDbConnection, ByRef sTableUzel As IFeatureTable)

        Try
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM sachty")
            Dim iCount As Integer = 0
            Dim iProgress As Integer = 0
            ' The running index for new features starts at the table's current feature count. It
            ' is passed to GetNewFeature along with its text plus one, and it grows only when a
            ' feature is added. For example, with 10 existing features the first new node gets 10
            ' and "11".
            Dim iFeatureCount As Integer = sTableUzel.Features.Count
            Dim currentFeature As IFeature
            Dim sPoznamka As String = String.Empty

            If dt.Rows.Count > 0 Then
                iCount = dt.Rows.Count - 1
                iProgress = 0
                unEdService.ProgressValue(iProgress)
                For iRow As Integer = 0 To iCount
                    '100*iRow/iCount = iProgress
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If
                    If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("x").GetType(), GetType(System.DBNull))) AndAlso _
                        (Not Object.ReferenceEquals(dt.Rows(iRow).Item("y").GetType(), GetType(System.DBNull))) Then
                        'Nove telo-objektu
                        Dim o_po_listPoints As New List(Of unEdPoint)
                        Dim o_ze_NewPoint As New unEdPoint

                        o_ze_NewPoint.X = CDbl(dt.Rows(iRow).Item("x"))
                        o_ze_NewPoint.Y = CDbl(dt.Rows(iRow).Item("y"))
                        o_po_listPoints.Add(o_ze_NewPoint)
                        Dim o_po_NewGraphicObject As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, o_po_listPoints)

                        'Novy Style
                        Dim o_ds_GraphicObjectStyle As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                        'Nova entita feature
                        Dim o_pr_NewFeature As IFeature = objFactory.GetNewFeature(o_po_NewGraphicObject, iFeatureCount, CStr(iFeatureCount + 1))
                        o_pr_NewFeature.Style = o_ds_GraphicObjectStyle

                        If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("jmeno").GetType(), GetType(System.DBNull))) AndAlso _
                                   dt.Rows(iRow).Item("jmeno").ToString.Length > 0 Then
                            ' The trimmed jmeno becomes the identifier when present. Otherwise the
                            ' source id is zero-padded to four digits: id 7 gives "ID0007", and id
                            ' 12345 gives "ID12345".
                            o_pr_NewFeature.sellaTiaID = dt.Rows(iRow).Item("jmeno").ToString().Trim()
                        Else
                            o_pr_NewFeature.sellaTiaID = String.Format("ID{0:D4}", dt.Rows(iRow).Item("id"))
                        End If

                        'Pridani noveho bodu
                        sTableUzel.FeatureAdd(o_pr_NewFeature)

                        'Nastaveni puvodniho datumu zmeny
                        currentFeature = o_pr_NewFeature
                        If Not currentFeature Is Nothing Then
                            Dim o_curDataRow As DataRow = currentFeature.DataRow
                            ' When dno or teren is null, the fixed values -2 and 0 are stored in
                            ' their place. A null typ gives SubType 100.
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("dno").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("dno") = dt.Rows(iRow).Item("dno")
                            Else
                                o_curDataRow("dno") = -2
                            End If

                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("teren").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("teren") = dt.Rows(iRow).Item("teren")
                            Else
                                o_curDataRow("teren") = 0
                            End If

                            'Set node subtype
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("typ").GetType(), GetType(System.DBNull))) Then
                                currentFeature.SubType = CInt(dt.Rows(iRow).Item("typ"))
                            Else
                                currentFeature.SubType = 100
                            End If

                            'Set node description
                            If dt.Columns.Contains("poznamka") Then
                                If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("poznamka").GetType(), GetType(System.DBNull))) Then
                                    sPoznamka = CStr(dt.Rows(iRow).Item("poznamka"))
                                    ' Line breaks are removed and not replaced, so "a" + CR + LF +
                                    ' "b" becomes "ab" with no space.
                                    If sPoznamka.Contains(vbCr) Then sPoznamka = sPoznamka.Replace(vbCr, String.Empty)
                                    If sPoznamka.Contains(vbLf) Then sPoznamka = sPoznamka.Replace(vbLf, String.Empty)
                                    o_curDataRow("poznamka") = sPoznamka
                                End If
                            End If

                            'Set unknown sewer system type value
                            o_curDataRow("c_system_odvodneni") = -1

                            'Set time of change
                            o_curDataRow("DATUM") = DateTime.Now
                            iFeatureCount += 1
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadNodeTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a line feature in k_usek for each q_potrubi row that has both manhole ids. Each line
    ''' runs from the upstream point (x_horni, y_horni) to the downstream point, with z set to 0.
    ''' The feature is linked to the nodes named in horni_sachta and dolni_sachta, and its material,
    ''' profile, unit-scaled sizes, slope, length, subtype and system type are filled from the row.
    ''' </summary>
    Private Sub LoadLinkTable(ByVal dbCon As OleDbConnection, ByRef sTableUsek As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableProfil As IFeatureTable, _
                              ByRef sTableProfilType As IFeatureTable, ByRef sTableMaterial As IFeatureTable)


        Try
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM q_potrubi")
            Dim iCount As Integer = 0
            Dim iProgress As Integer = 0
            Dim iFeatureCount As Integer = sTableUsek.Features.Count
            Dim currentFeature As IFeature
            Dim sPoznamka As String = String.Empty

            If dt.Rows.Count > 0 Then
                iCount = dt.Rows.Count - 1
                iProgress = 0
                unEdService.ProgressValue(iProgress)
                For iRow As Integer = 0 To iCount
                    '100*iRow/iCount = iProgress
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If
                    If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("id_sachta_horni").GetType(), GetType(System.DBNull))) AndAlso _
                        (Not Object.ReferenceEquals(dt.Rows(iRow).Item("id_sachta_dolni").GetType(), GetType(System.DBNull))) Then
                        'Nove telo-objektu
                        Dim o_po_listPoints As New List(Of unEdPoint)
                        ' CDbl throws on a null coordinate. The Try wraps the whole loop, so one
                        ' such row ends the rest of the pipe import, while the pipes added before
                        ' it stay.
                        Dim startPoint As New unEdPoint(CDbl(dt.Rows(iRow).Item("x_horni")), _
                                                        CDbl(dt.Rows(iRow).Item("y_horni")), 0.0)
                        o_po_listPoints.Add(startPoint)
                        Dim endPoint As New unEdPoint(CDbl(dt.Rows(iRow).Item("x_dolni")), _
                                                    CDbl(dt.Rows(iRow).Item("y_dolni")), 0.0)
                        o_po_listPoints.Add(endPoint)
                        Dim o_po_NewGraphicObject As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, o_po_listPoints)
                        Dim startVertex As unEdPoint = o_po_NewGraphicObject.Vertex(0)
                        Dim endVertex As unEdPoint = o_po_NewGraphicObject.Vertex(o_po_NewGraphicObject.Vertexes.Count - 1)
                        'Novy Style
                        Dim o_ds_GraphicObjectStyle As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                        'Nova entita feature
                        Dim o_pr_NewFeature As IFeature = objFactory.GetNewFeature(o_po_NewGraphicObject, iFeatureCount, CStr(iFeatureCount + 1))
                        o_pr_NewFeature.Style = o_ds_GraphicObjectStyle

                        ' Columns.Contains is tested first, and AndAlso short-circuits, so a
                        ' source without muid falls through to the "ID" + four-digit id form
                        ' instead of throwing.
                        If dt.Columns.Contains("muid") AndAlso (Not Object.ReferenceEquals(dt.Rows(iRow).Item("muid").GetType(), GetType(System.DBNull))) AndAlso _
                                   dt.Rows(iRow).Item("muid").ToString.Length > 0 Then
                            o_pr_NewFeature.sellaTiaID = dt.Rows(iRow).Item("muid").ToString().Trim()
                        Else
                            o_pr_NewFeature.sellaTiaID = String.Format("ID{0:D4}", dt.Rows(iRow).Item("id"))
                        End If

                        'Pridani noveho useku
                        sTableUsek.FeatureAdd(o_pr_NewFeature)

                        'Nastaveni puvodniho datumu zmeny
                        currentFeature = o_pr_NewFeature
                        If Not currentFeature Is Nothing Then
                            Dim o_curDataRow As DataRow = currentFeature.DataRow

                            'Populate referencing end nodes
                            currentFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CStr(dt.Rows(iRow).Item("horni_sachta"))))
                            ' Both end connections use the node name text from the row, resolved
                            ' by GetNodeID. A name with no match gives an empty node ID instead of
                            ' an error.
                            currentFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, CStr(dt.Rows(iRow).Item("dolni_sachta"))))

                            'Pipe material
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("material").GetType(), GetType(System.DBNull))) Then
                                ' Pipe materials are added to c_material on demand with the same
                                ' short-code rule and fallback coefficients as LoadMaterialTable,
                                ' so every material a pipe names exists there afterwards.
                                Dim sMaterialID As String = dt.Rows(iRow).Item("material").ToString()
                                'Test if material already exist
                                If MaterialAlreadyExists(sTableMaterial, sMaterialID) = False Then
                                    'Insert of new material
                                    InsertNewMaterial(sTableMaterial, sMaterialID, sMaterialID.ToString().Substring(0, Math.Min(2, sMaterialID.Length)), 0.000001, 100.0)
                                End If
                                o_curDataRow("c_material") = sMaterialID
                            End If

                            'Pipe Profile ID type
                            Dim iProfilType As Integer = -1
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("typ_profilu").GetType(), GetType(System.DBNull))) Then
                                iProfilType = CInt(dt.Rows(iRow).Item("typ_profilu"))
                            End If
                            ' Types above 4 become 0, and a null type stays -1. For example, 7
                            ' gives 0 and 2 gives 2. LoadObjectTable applies the same rule to
                            ' orifice profiles.
                            If iProfilType > 4 Then iProfilType = 0

                            o_curDataRow("c_profil_typ") = iProfilType

                            'Pipe profile width
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("sirka_profilu").GetType(), GetType(System.DBNull))) Then
                                ' Source sizes are divided by 1000: 300 is stored as 0.3.
                                ' vyska_profilu below is scaled the same way.
                                o_curDataRow("sirka") = (CDbl(dt.Rows(iRow).Item("sirka_profilu")) / 1000.0)
                            End If

                            'Pipe profile height
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("vyska_profilu").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("vyska") = (CDbl(dt.Rows(iRow).Item("vyska_profilu")) / 1000.0)
                            End If

                            'Pipe profile ID value
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("popis_profilu").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("c_profil_nazev") = CStr(dt.Rows(iRow).Item("popis_profilu"))
                            End If

                            'Pipe connection of upstream node
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("horni_napojeni").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("vtok") = dt.Rows(iRow).Item("horni_napojeni")
                            End If

                            'Pipe connection of downstream node
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("dolni_napojeni").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("vytok") = dt.Rows(iRow).Item("dolni_napojeni")
                            End If

                            'Pipe slope
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("sklon").GetType(), GetType(System.DBNull))) Then
                                ' Slope is multiplied by 1000, so a source 0.005 is stored as 5.
                                o_curDataRow("sklon") = (1000.0 * CDbl(dt.Rows(iRow).Item("sklon")))
                            End If

                            'Pipes length
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("delka").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("delka") = dt.Rows(iRow).Item("delka")
                            End If

                            'Pipes c_stoka
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("stoka").GetType(), GetType(System.DBNull))) Then
                                o_curDataRow("c_stoka") = dt.Rows(iRow).Item("stoka")
                            End If

                            'V Obvebex2 typ je stanoven pro usek. V unEdu jej zjistim z geometrie rozhranim sachet.
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("typ").GetType(), GetType(System.DBNull))) AndAlso _
                                               dt.Rows(iRow).Item("typ").ToString.Length > 0 Then
                                ' Tests run in order and the first substring that matches wins.
                                ' "podtlakova" contains "tlakova", so it must be tested before
                                ' "tlakova" to get SubType 30 and not 20. A text matching none of
                                ' the words gives -1.
                                Dim sTyp As String = CStr(dt.Rows(iRow).Item("typ"))
                                If (sTyp.Contains("gravitacni")) Then
                                    currentFeature.SubType = 10
                                ElseIf (sTyp.Contains("podtlakova")) Then
                                    currentFeature.SubType = 30
                                    o_curDataRow("c_system_odvodneni") = 1
                                ElseIf (sTyp.Contains("tlakova")) Then
                                    currentFeature.SubType = 20
                                    o_curDataRow("c_system_odvodneni") = 1
                                ElseIf (sTyp.Contains("vytlak")) Then
                                    currentFeature.SubType = 20
                                ElseIf (sTyp.Contains("domovni_pripojka")) Then
                                    currentFeature.SubType = 50
                                Else
                                    currentFeature.SubType = -1
                                End If

                                ' This second chain assigns c_system_odvodneni on every path, so
                                ' its result is the value that remains for the pipe. For example,
                                ' "tlakova splaskova" ends with SubType 20 and system 1, and
                                ' "tlakova" alone ends with system -1.
                                If (sTyp.Contains("splaskova")) Then
                                    o_curDataRow("c_system_odvodneni") = 1
                                ElseIf (sTyp.Contains("destova")) Then
                                    o_curDataRow("c_system_odvodneni") = 2
                                ElseIf (sTyp.Contains("jednotna")) Then
                                    o_curDataRow("c_system_odvodneni") = 3
                                Else
                                    o_curDataRow("c_system_odvodneni") = -1
                                End If
                            Else
                                ' A null or empty typ leaves both the subtype and the system type
                                ' at -1.
                                currentFeature.SubType = -1
                                o_curDataRow("c_system_odvodneni") = -1
                            End If

                            'Set link description
                            If dt.Columns.Contains("poznamka") AndAlso (Not Object.ReferenceEquals(dt.Rows(iRow).Item("poznamka").GetType(), GetType(System.DBNull))) Then
                                sPoznamka = CStr(dt.Rows(iRow).Item("poznamka"))

                                If sPoznamka.Contains(vbCr) Then sPoznamka = sPoznamka.Replace(vbCr, String.Empty)
                                If sPoznamka.Contains(vbLf) Then sPoznamka = sPoznamka.Replace(vbLf, String.Empty)
                                o_curDataRow("poznamka") = sPoznamka
                            End If

                            'Set time of change
                            o_curDataRow("DATUM") = DateTime.Now

                            ' The index advances only for pipes actually added, so feature indexes
                            ' stay consecutive when rows are skipped.
                            iFeatureCount += 1
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadLinkTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the structures of one kind. It picks the q_objekty rows whose typ equals the
    ''' argument, and each must have an id, a source manhole name and exactly one definition row
    ''' whose target name (kam_jmeno) is not null. The geometry is a two-point line between the
    ''' first vertices of the two named nodes. The subtype and the flow or profile fields depend on
    ''' typ. Rows that fail a check are skipped, and an exception ends the stage.
    ''' </summary>
    Private Sub LoadObjectTable(ByVal dbCon As OleDbConnection, ByRef sTableObject As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByVal typ As Integer)
        Try
            Dim DataRows As DataRow()
            Dim c_DataRows As DataRow() = Nothing
            Dim e_DataRows As DataRow() = Nothing
            Dim iProfilType As Integer = -1
            ' q_objekty is read and filtered again on each call, so the three calls in
            ' OpenObvebex3File read it three times.
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM q_objekty")
            DataRows = dt.Select(String.Format("typ={0}", typ))

            If (Not DataRows Is Nothing) AndAlso DataRows.Count > 0 Then
                ' The definition table and the profile table are read once per call, and only when
                ' there are structures of this type to import.
                Dim qo_def As DataTable = GetDataTable(dbCon, "SELECT * FROM q_objekty_definice")
                Dim profily As DataTable = GetDataTable(dbCon, "SELECT * FROM profily")

                Dim iCount As Integer = 0
                Dim iProgress As Integer = 0
                Dim iRow As Integer = 0
                Dim iFeatureCount As Integer = sTableObject.Features.Count
                Dim row As DataRow

                iCount = DataRows.Count - 1
                iProgress = 0
                unEdService.ProgressValue(iProgress)

                For iRow = 0 To iCount
                    '100*iRow/iCount = iProgress
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If

                    If (Not Object.ReferenceEquals(DataRows(iRow).Item("id").GetType(), GetType(System.DBNull))) AndAlso _
                        (Not Object.ReferenceEquals(DataRows(iRow).Item("sachta_jmeno").GetType(), GetType(System.DBNull))) Then

                        'Import k_otvor
                        c_DataRows = qo_def.Select(String.Format("id_objekt={0}", DataRows(iRow).Item("id").ToString()))
                        ' Objects with no definition row, or with more than one, are skipped.
                        If (Not c_DataRows Is Nothing) AndAlso c_DataRows.Count = 1 Then
                            If (Not Object.ReferenceEquals(c_DataRows(0).Item("kam_jmeno").GetType(), GetType(System.DBNull))) Then
                                Dim listPoints As New List(Of unEdPoint)

                                'Set geometry of line connecting manhole objects
                                Dim ls_o_Point As New unEdPoint(sTableUzel.Feature(DataRows(iRow).Item("sachta_jmeno").ToString()).GraphicObject.Vertex(0))
                                listPoints.Add(ls_o_Point)
                                Dim ls_d_Point As New unEdPoint(sTableUzel.Feature(c_DataRows(0).Item("kam_jmeno").ToString()).GraphicObject.Vertex(0))
                                listPoints.Add(ls_d_Point)
                                Dim o_NewGraphicObject As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, listPoints)
                                'Novy Style
                                Dim o_GraphicObjectStyle As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)

                                'Create new feature
                                Dim o_NewFeature As IFeature = objFactory.GetNewFeature(o_NewGraphicObject, iFeatureCount, CStr(iFeatureCount + 1))
                                o_NewFeature.Style = o_GraphicObjectStyle

                                'Set new feature identifier
                                If dt.Columns.Contains("muid") AndAlso (Not Object.ReferenceEquals(DataRows(iRow).Item("muid").GetType(), GetType(System.DBNull))) AndAlso _
                                    DataRows(iRow).Item("muid").ToString.Length > 0 Then
                                    o_NewFeature.sellaTiaID = DataRows(iRow).Item("muid").ToString().Trim()
                                Else
                                    ' The fallback identifier uses the prefix CS, for example id
                                    ' 12 gives "CS0012", unlike the "ID" prefix used for nodes,
                                    ' pipes and catchments.
                                    o_NewFeature.sellaTiaID = String.Format("CS{0:D4}", DataRows(iRow).Item("id"))
                                End If

                                'Add newly created featue to feature class
                                sTableObject.FeatureAdd(o_NewFeature)

                                If Not o_NewFeature Is Nothing Then
                                    'Set feature subtype
                                    If typ = 3 Then
                                        'Ma objekt typ preliv
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("ok_typ_prelivu").GetType(), GetType(System.DBNull))) Then
                                            ' For weirs, the subtype is one more than
                                            ' ok_typ_prelivu. For example, 2 gives 3, and a null
                                            ' value gives 1. Type 4 always gets 2, and type 5
                                            ' always gets -1.
                                            o_NewFeature.SubType = 1 + CInt(c_DataRows(0).Item("ok_typ_prelivu"))
                                        Else
                                            o_NewFeature.SubType = 1
                                        End If
                                    ElseIf typ = 4 Then
                                        'Ma objekt typ vyrez
                                        o_NewFeature.SubType = 2
                                    ElseIf typ = 5 Then
                                        'Ma objekt typ otvor
                                        o_NewFeature.SubType = -1
                                    End If

                                    'Populate referencing end nodes
                                    o_NewFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, DataRows(iRow).Item("sachta_jmeno").ToString()))
                                    o_NewFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, c_DataRows(0).Item("kam_jmeno").ToString()))

                                    row = o_NewFeature.DataRow

                                    'Set other feature attributes
                                    If typ = 3 Then
                                        'Ma objekt typ preliv
                                        'Flow type
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_zpusob").GetType(), GetType(System.DBNull))) Then
                                            ' The stored calculation type is the source code plus
                                            ' one, so 0 becomes 1. Type 4 uses the same shift.
                                            row.Item("c_vypocet_typ") = 1 + CInt(c_DataRows(0).Item("vypocet_zpusob"))
                                        End If

                                        'Flow value
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_hodnota").GetType(), GetType(System.DBNull))) Then
                                            row.Item("vypocet_hodnota") = CDbl(c_DataRows(0).Item("vypocet_hodnota"))
                                        End If
                                    ElseIf typ = 4 Then
                                        'Ma objekt typ vyrez
                                        'Flow type
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_zpusob").GetType(), GetType(System.DBNull))) Then
                                            row.Item("c_vypocet_typ") = 1 + CInt(c_DataRows(0).Item("vypocet_zpusob"))
                                        End If
                                        'Flow value
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_hodnota").GetType(), GetType(System.DBNull))) Then
                                            ' For type 4 the same source value goes to q_konst,
                                            ' while for weirs it goes to vypocet_hodnota.
                                            row.Item("q_konst") = CDbl(c_DataRows(0).Item("vypocet_hodnota"))
                                        End If
                                    ElseIf typ = 5 Then
                                        'Ma objekt typ otvor

                                        'Edge level
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_hodnota").GetType(), GetType(System.DBNull))) Then
                                            ' For orifices, vypocet_hodnota holds the edge level
                                            ' and vypocet_zpusob holds a profile id into profily.
                                            ' The profile fields below are written only when
                                            ' exactly one profile row has that id.
                                            row.Item("uroven_hrany") = CDbl(c_DataRows(0).Item("vypocet_hodnota"))
                                        End If

                                        'Profile ID
                                        If (Not Object.ReferenceEquals(c_DataRows(0).Item("vypocet_zpusob").GetType(), GetType(System.DBNull))) Then
                                            e_DataRows = profily.Select(String.Format("id={0}", CInt(c_DataRows(0).Item("vypocet_zpusob"))))
                                            If (Not e_DataRows Is Nothing) AndAlso e_DataRows.Count = 1 Then

                                                'Get profile type
                                                iProfilType = -1
                                                If (Not Object.ReferenceEquals(e_DataRows(0).Item("typ").GetType(), GetType(System.DBNull))) Then
                                                    iProfilType = CInt(e_DataRows(0).Item("typ"))
                                                End If

                                                If iProfilType > 4 Then iProfilType = 0

                                                row.Item("c_profil_typ") = iProfilType

                                                'Get profile width
                                                If (Not Object.ReferenceEquals(DataRows(iRow).Item("sirka").GetType(), GetType(System.DBNull))) Then
                                                    ' Width, height and name are read from the object
                                                    ' row, not from the profile row that was found. The
                                                    ' profile row supplies only the type. Sizes are
                                                    ' divided by 1000 in the same way as for pipes.
                                                    row.Item("sirka") = (CDbl(DataRows(iRow).Item("sirka")) / 1000.0)
                                                End If

                                                'Get profile height
                                                If (Not Object.ReferenceEquals(DataRows(iRow).Item("vyska").GetType(), GetType(System.DBNull))) Then
                                                    row.Item("vyska") = (CDbl(DataRows(iRow).Item("vyska")) / 1000.0)
                                                End If

                                                'Get profile name
                                                If (Not Object.ReferenceEquals(DataRows(iRow).Item("nazev").GetType(), GetType(System.DBNull))) Then
                                                    row.Item("c_profil_nazev") = DataRows(iRow).Item("nazev")
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Set time of change
                                    row.Item("DATUM") = DateTime.Now
                                    iFeatureCount += 1
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadObjectTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a polygon feature in povodi for each catchment that has vertex rows, sorted by
    ''' poradi. Each catchment is attached to a manhole chosen from its pipes, gets a system type
    ''' from that pipe's typ, and copies kf, population, area and note when the target table has
    ''' those columns. Catchments without vertices are skipped.
    ''' </summary>
    Private Sub LoadCatchmentTable(ByVal dbCon As OleDbConnection, ByRef sTablePovodi As IFeatureTable, ByRef sTableUzel As IFeatureTable)
        Try
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM povodi")

            If dt.Rows.Count > 0 Then

                Dim povodi_def As DataTable = GetDataTable(dbCon, "select * from povodi_definice")
                ' q_potrubi is read again here so that each catchment's pipes can be found through
                ' their id_povodi column.
                Dim q_potrubi As DataTable = GetDataTable(dbCon, "select * from q_potrubi")
                Dim c_DataRows As DataRow()

                Dim iCount As Integer = dt.Rows.Count - 1
                Dim iProgress As Integer = 0
                Dim iRow As Integer
                Dim iFeatureCount As Integer = sTablePovodi.Features.Count
                Dim currentFeature As IFeature
                Dim sPoznamka As String = String.Empty

                unEdService.ProgressValue(iProgress)
                For iRow = 0 To iCount
                    If CInt(100 * iRow / (iCount + 1)) <> iProgress Then
                        iProgress = CInt(100 * iRow / (iCount + 1))
                        unEdService.ProgressValue(iProgress)
                    End If

                    ' The catchment id is formatted without quotes, so it is compared as a number
                    ' against id_povodi.
                    c_DataRows = povodi_def.Select(String.Format("id_povodi={0}", dt.Rows(iRow).Item("id")), "poradi")

                    If (Not c_DataRows Is Nothing) AndAlso c_DataRows.Count > 0 Then
                        Dim listPoints As New List(Of unEdPoint)
                        Dim niCount As Integer = c_DataRows.Count - 1

                        For niRow As Integer = 0 To niCount

                            Dim New_Point As New unEdPoint
                            New_Point.X = CDbl(c_DataRows(niRow).Item("x"))
                            New_Point.Y = CDbl(c_DataRows(niRow).Item("y"))
                            listPoints.Add(New_Point)
                        Next

                        Dim o_NewGraphicObject As IGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, listPoints)
                        'Novy Style
                        Dim o_GraphicObjectStyle As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)

                        'Novy prvok
                        Dim o_NewFeature As IFeature = objFactory.GetNewFeature(o_NewGraphicObject, iFeatureCount, CStr(iFeatureCount + 1))
                        o_NewFeature.Style = o_GraphicObjectStyle

                        ' The identifier comes from jmeno first, then from muid if the column
                        ' exists, and otherwise from "ID" plus the four-digit id.
                        If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("jmeno").GetType(), GetType(System.DBNull))) AndAlso _
                                dt.Rows(iRow).Item("jmeno").ToString.Length > 0 Then
                            o_NewFeature.sellaTiaID = dt.Rows(iRow).Item("jmeno").ToString().Trim()
                        ElseIf dt.Columns.Contains("muid") AndAlso (Not Object.ReferenceEquals(dt.Rows(iRow).Item("muid").GetType(), GetType(System.DBNull))) AndAlso _
                                dt.Rows(iRow).Item("muid").ToString.Length > 0 Then
                            o_NewFeature.sellaTiaID = dt.Rows(iRow).Item("muid").ToString().Trim()
                        Else
                            o_NewFeature.sellaTiaID = String.Format("ID{0:D4}", dt.Rows(iRow).Item("id"))
                        End If

                        'Pridani noveho povodi
                        sTablePovodi.FeatureAdd(o_NewFeature)

                        'Nastaveni puvodniho datumu zmeny
                        currentFeature = o_NewFeature
                        If Not currentFeature Is Nothing Then
                            ' -1 means no pipe was chosen. It stays -1 when the catchment has no
                            ' qualifying pipes, and then neither the connection nor the system
                            ' type is set.
                            Dim selectedLineSurface As Integer = -1

                            ' Only pipes with both manhole ids are considered. This is the same
                            ' condition LoadLinkTable uses to decide which pipes to import.
                            c_DataRows = q_potrubi.Select(String.Format("id_povodi={0} AND id_sachta_horni IS NOT NULL AND id_sachta_dolni IS NOT NULL", dt.Rows(iRow).Item("id")))

                            If (Not c_DataRows Is Nothing) AndAlso c_DataRows.Count > 0 Then
                                niCount = c_DataRows.Count - 1
                                selectedLineSurface = 0

                                Dim start_sachta_ids As New List(Of Integer)
                                Dim end_sachta_ids As New List(Of Integer)

                                ' end_sachta_ids collects each pipe's upstream id and
                                ' start_sachta_ids collects each downstream id, both in row order.
                                For niRow As Integer = 0 To niCount
                                    end_sachta_ids.Add(CInt(c_DataRows(niRow).Item("id_sachta_horni")))
                                    start_sachta_ids.Add(CInt(c_DataRows(niRow).Item("id_sachta_dolni")))

                                Next

                                ' Chooses the first pipe whose upstream node is not the downstream
                                ' node of any pipe in the catchment. For example, pipes A (1 to 2)
                                ' and B (2 to 3) have downstream ids {2, 3}, so A is chosen
                                ' because 1 is not among them. If every pipe fails the test, index
                                ' 0 stays chosen.
                                For iNode As Integer = 0 To niCount
                                    If start_sachta_ids.Contains(end_sachta_ids(iNode)) = False Then
                                        selectedLineSurface = iNode
                                        Exit For
                                    End If
                                Next

                                ' The catchment connects to the chosen pipe's horni_sachta node,
                                ' resolved through GetNodeID.
                                currentFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", GetNodeID(sTableUzel, c_DataRows(selectedLineSurface).Item("horni_sachta").ToString()))
                            End If

                            Dim o_curDataRow As DataRow = currentFeature.DataRow

                            ' Every catchment gets SubType -1. Only the system type varies.
                            currentFeature.SubType = -1
                            ' Uses the same substring mapping as the second chain in
                            ' LoadLinkTable, applied to the chosen pipe's typ text. Without a
                            ' chosen pipe, c_system_odvodneni is not written at all.
                            If (Not c_DataRows Is Nothing) AndAlso (c_DataRows.Count > 0) AndAlso (selectedLineSurface > -1) Then
                                'Set water system type
                                Dim sTyp As String = c_DataRows(selectedLineSurface).Item("typ").ToString()
                                If (sTyp.Contains("splaskova")) Then
                                    o_curDataRow("c_system_odvodneni") = 1
                                ElseIf (sTyp.Contains("destova")) Then
                                    o_curDataRow("c_system_odvodneni") = 2
                                ElseIf (sTyp.Contains("jednotna")) Then
                                    o_curDataRow("c_system_odvodneni") = 3
                                Else
                                    o_curDataRow("c_system_odvodneni") = -1
                                End If
                            End If

                            'Set KF coefficient value
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("psi").GetType(), GetType(System.DBNull))) Then
                                ' The psi value is stored as kf. Each optional attribute is
                                ' written only when the target table has that column, so tables
                                ' without it import without error.
                                If currentFeature.Parent.DataTable.Columns.Contains("kf") Then o_curDataRow("kf") = dt.Rows(iRow).Item("psi")
                            End If

                            'Set population number
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("obyvatel").GetType(), GetType(System.DBNull))) Then
                                If currentFeature.Parent.DataTable.Columns.Contains("obyvatel") Then o_curDataRow("obyvatel") = dt.Rows(iRow).Item("obyvatel")
                            End If

                            'Set catchment area
                            If (Not Object.ReferenceEquals(dt.Rows(iRow).Item("plocha").GetType(), GetType(System.DBNull))) Then
                                If currentFeature.Parent.DataTable.Columns.Contains("plocha") Then o_curDataRow("plocha") = dt.Rows(iRow).Item("plocha")
                            End If

                            'Set catchment description
                            If dt.Columns.Contains("poznamka") AndAlso (Not Object.ReferenceEquals(dt.Rows(iRow).Item("poznamka").GetType(), GetType(System.DBNull))) Then
                                sPoznamka = CStr(dt.Rows(iRow).Item("poznamka"))

                                If sPoznamka.Contains(vbCr) Then sPoznamka = sPoznamka.Replace(vbCr, String.Empty)
                                If sPoznamka.Contains(vbLf) Then sPoznamka = sPoznamka.Replace(vbLf, String.Empty)
                                o_curDataRow("poznamka") = sPoznamka
                            End If

                            'Set time of change
                            o_curDataRow("DATUM") = DateTime.Now
                            iFeatureCount += 1
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:LoadCatchmentTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a manhole name to the UNEDID value stored in k_uzel, with single quotes doubled for
    ''' the Select expression. It returns the first match's stored text, which can differ from
    ''' NodeName when the table compares case-insensitively. It returns an empty string when there
    ''' is no match or an error occurs.
    ''' </summary>
    Private Function GetNodeID(ByVal sTableUzel As IFeatureTable, ByVal NodeName As String) As String
        Dim NodeID As String = ""
        Try
            Dim sWhereClause As String = String.Format("UNEDID='{0}'", Replace(NodeName, "'", "''"))
            Dim DataRows() As DataRow = sTableUzel.DataTable.Select(sWhereClause)
            If DataRows.Length > 0 Then
                NodeID = DataRows(0).Item("UNEDID").ToString
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportObvebex3:GetNodeID", ex)
        End Try
        Return NodeID
    End Function

End Module
