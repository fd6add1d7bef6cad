' Imports survey data into the program's feature tables: the manholes and pipes of a sewer line
' come from delimited text files or an Excel workbook, and river cross-section points come from
' CSV files. Each opener turns its source into an array of delimited lines whose first entry is a
' header, then passes it to a reader. The reader parses each row, updates the feature with the
' same unedid or creates a new one, and fills its data row. Manholes must be read before pipes,
' because each pipe takes its end points and fallback invert levels from the k_uzel features it
' names. The sewer line name is registered once in c_stoka and stamped on every pipe; non-standard
' pipe shapes get a named profile stored as a WKB polygon in c_profil_nazev. Problems are logged
' through GlobalWriteError, and each reader returns False when any data row could not be imported.
Imports ogr = OSGeo.OGR
Imports unedtl = sellaTia.TypeLib
Imports sellaTia.Import.unEdImportMain
Imports sellaTia.Import.unEdImportMath
Imports sellaTia.Import.unEdImportMUP
Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' Holds only module-level procedures with no shared fields; the readers communicate through the
''' feature tables returned by unEdService.Table and the objects built by objFactory, so the order
''' of calls decides what each reader can find.
''' </summary>
Module unEdImportStructZALBETOR

#Region "LOCALCODE SEWER TEXT IMPORT CLASS"


    ''' <summary>
    ''' Method opens sewer survey text files, which can contain 
    ''' very first, 'manual' drafted 'designed' for mapping purposes 
    ''' structural data.
    ''' </summary>
    ''' <param name="strFolderName">Folder where to find text files.</param>
    ''' <returns><c>TRUE</c> if all step were carried out successfully 
    ''' and no error occured; otherwise <c>FALSE</c>.</returns>
    Friend Function OpenZALBETORSewerSurveyTextFiles(ByVal strFolderName As String) As Boolean
        ' After both loops this holds the outcome of the pipe import, because the pipe loop
        ' overwrites it; a failed manhole import is logged and then pipes are still read, since
        ' Exit For leaves idx inside the array.
        Dim bln_result As Boolean = False

        Try
            'Reading manholes files
            Dim arr_file_names() As String = {"manhole.txt", "manholes.txt", "manhole.csv", "manholes.csv", "manhole.prn", "manholes.prn"}
            ' idx is declared outside the loops because its value after each loop is tested: Exit
            ' For leaves it at the index of the file that was read, while running off the end
            ' leaves it at arr_file_names.Count, which is 6 here.
            Dim idx As Integer = 0
            ' Candidate names are tried in order, so with both manhole.txt and manholes.csv
            ' present only manhole.txt is read; the first existing file is used whether its import
            ' succeeds or fails.
            For idx = 0 To arr_file_names.Count - 1
                If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.CombinePath(strFolderName, arr_file_names(idx))) Then
                    bln_result = ReadStringArray_ZALBETORSewerSurvey_Manhole(GetTextFileContentAsStringArray(My.Computer.FileSystem.CombinePath(strFolderName, arr_file_names(idx))))
                    If bln_result Then
                        Exit For
                    Else : GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile_OLEDB", Nothing, arr_file_names(idx) & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_manhole_data_import"))
                        Exit For
                    End If
                End If
            Next
            ' idx can only exceed the last index when the loop finished without Exit For, that is
            ' when none of the six manhole names exists in the folder; the import then stops
            ' before any pipe is read.
            If idx > arr_file_names.Count - 1 Then
                MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_manhole_file_does_not_exist"), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"))
                Return False
            End If

            'Reading pipes files
            arr_file_names = {"pipe.txt", "pipes.txt", "pipe.csv", "pipes.csv", "pipe.prn", "pipes.prn"}
            ' Same scan for the pipe file; by now the manhole features exist in k_uzel, which the
            ' pipe reader needs to find each pipe's end nodes.
            For idx = 0 To arr_file_names.Count - 1
                If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.CombinePath(strFolderName, arr_file_names(idx))) Then
                    ' Reading the line name also registers it in c_stoka. The line name comes
                    ' from the survey folder name. If that name is already registered, every
                    ' candidate file is skipped.
                    Dim strSewerPipeName As String = CheckAndGetSewerPipeLineName(strFolderName)
                    ' An empty name makes the loop move on without Exit For, so when every
                    ' candidate is skipped this way idx ends past the array and the pipe file is
                    ' reported as missing.
                    If strSewerPipeName.Length > 0 Then
                        bln_result = ReadStringArray_ZALBETORSewerSurvey_Pipe(GetTextFileContentAsStringArray(My.Computer.FileSystem.CombinePath(strFolderName, arr_file_names(idx))), strSewerPipeName)
                        If bln_result Then
                            Exit For
                        Else : GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile_OLEDB", Nothing, arr_file_names(idx) & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_pipe_data_import"))
                            Exit For
                        End If
                    End If
                End If
            Next
            If idx > arr_file_names.Count - 1 Then
                MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_pipe_file_does_not_exist"), unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_error"))
                Return False
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyTextFiles", ex)
        End Try

        ' An exception anywhere above is logged and leaves bln_result at whatever the last
        ' completed import set.
        Return bln_result
    End Function


    ''' <summary>
    ''' Method reads the input parameter string array and
    ''' converted lines into unEd2 structural system object.
    ''' </summary>
    ''' <param name="arrFileLines">Input string array representating text file content.</param>
    ''' <returns><c>TRUE</c> if all step were carried out successfully
    ''' and no error occured; otherwise <c>FALSE</c>.</returns>
    Private Function ReadStringArray_ZALBETORSewerSurvey_Manhole(ByVal arrFileLines() As String) As Boolean
        ' Becomes True once the header checks pass and is cleared by the first data row that is
        ' neither skipped nor imported; it is never set back to True, so one bad row makes the
        ' whole call return False while later rows are still processed.
        Dim bln_result As Boolean = False

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_manholes_table"))

            ' Manholes are matched and stored in k_uzel; the pipe reader later looks up its FROM
            ' and TO nodes in this same table.
            Dim sTable As unedtl.IFeatureTable = unEdService.Table("k_uzel")

            ' At least two entries are required because entry 0 is treated as a header and never
            ' parsed; a file holding only a header returns False.
            If arrFileLines Is Nothing Then Return bln_result
            If arrFileLines.Length <= 1 Then Return bln_result

            'ID;X;Y;TERRAIN;DEPTH;SHAPE;WIDTH;LENGTH;NOTE

            Dim strDelimeter As String = ""
            ' The delimiter is chosen once from the first data line, preferring tab, then
            ' semicolon, then comma, and is applied to every following line; a line written with
            ' another delimiter splits into too few fields and is skipped.
            If arrFileLines(1).Contains(ControlChars.Tab) Then
                strDelimeter = ControlChars.Tab
            ElseIf arrFileLines(1).Contains(";") Then
                strDelimeter = ";"
            ElseIf arrFileLines(1).Contains(",") Then
                strDelimeter = ","
            End If

            Dim lstFeatures As List(Of unedtl.IFeature) = Nothing
            Dim arrLineData() As String = Nothing
            Dim intPercentage As Integer = 0

            Dim bln_yet_exist As Boolean = False
            Dim dbl_xyz_coord As Double = 0

            bln_result = True
            For ctr As Integer = 1 To arrFileLines.Length - 1

                ' Progress is relative to the whole array including the header: with 11 entries
                ' the last row reports CInt(100 * 10 / 11) = 91.
                intPercentage = CInt(100 * ctr / arrFileLines.Length)
                unEdService.ProgressValue(intPercentage)

                ' Missing and empty entries are skipped before the success check at the end of the
                ' loop body, so they never make the result False; this also covers the trailing
                ' Nothing entry that the Excel openers leave at the end of the array.
                If arrFileLines(ctr) Is Nothing Then Continue For
                If arrFileLines(ctr).Length <= 0 Then Continue For

                bln_yet_exist = False

                arrLineData = arrFileLines(ctr).Split({strDelimeter}, StringSplitOptions.None)
                ' A row needs at least nine fields, ID through NOTE, because UpdateData_Manhole
                ' reads indexes up to 8; shorter rows are skipped silently and do not affect the
                ' result.
                If arrLineData.Length <= 8 Then Continue For

                ' Rows without an ID are skipped the same way; the trimmed ID is written back so
                ' the lookup, the new feature's ID and the district and street parsing all see it
                ' without surrounding spaces.
                If arrLineData(0).Trim.Length <= 0 Then Continue For

                'ID;X;Y;TERRAIN;DEPTH;SHAPE;WIDTH;LENGTH;NOTE
                arrLineData(0) = arrLineData(0).Trim

                Dim lstPoints As New List(Of unedtl.unEdPoint)
                Dim pt As New unedtl.unEdPoint

                'convert x,y and z coordinates
                If Double.TryParse(StringToNumber(arrLineData(1)), dbl_xyz_coord) Then
                    pt.X = dbl_xyz_coord
                    If Double.TryParse(StringToNumber(arrLineData(2)), dbl_xyz_coord) Then
                        pt.Y = dbl_xyz_coord
                        If Double.TryParse(StringToNumber(arrLineData(3)), dbl_xyz_coord) Then
                            pt.Z = dbl_xyz_coord

                            ' Reached only when X, Y and terrain all parse; the terrain value
                            ' becomes the point's Z, which UpdateData_Manhole turns into the
                            ' invert level and the pipe reader later uses as the node elevation.
                            ' Single quotes in the ID are doubled so the filter expression stays
                            ' valid.
                            lstFeatures = sTable.SelectFeatures(String.Format("unedid='{0}'", arrLineData(0).Replace("'", "''")))
                            If Not lstFeatures Is Nothing Then
                                ' Exactly one match counts as an existing manhole; no match, or
                                ' more than one, falls through to creating a new feature with this
                                ' ID.
                                If lstFeatures.Count = 1 Then
                                    bln_yet_exist = True

                                    ' Existing manholes are overwritten in place, their position
                                    ' included, and are then marked as selected.
                                    UpdateData_Manhole(lstFeatures(0), arrLineData, pt, True)

                                    lstFeatures(0).Selected = True
                                End If
                            End If

                            'add new feature
                            If Not bln_yet_exist Then
                                ' The list holds the single vertex of the new point graphic; the
                                ' row index ctr is passed to GetNewFeature together with the ID.
                                lstPoints.Add(pt)
                                Dim graphic As unedtl.IGraphicObject = objFactory.GetNewGraphicObject(unedtl.enumGraphicObjectType.POINT, lstPoints)
                                Dim graphicStyle As unedtl.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(unedtl.enumGraphicObjectType.POINT)
                                Dim feat As unedtl.IFeature = objFactory.GetNewFeature(graphic, ctr, arrLineData(0))
                                feat.Style = graphicStyle
                                sTable.FeatureAdd(feat)

                                If Not feat Is Nothing Then
                                    ' Field values are filled after FeatureAdd with IsUpdate
                                    ' False, so no change report is written for new manholes.
                                    UpdateData_Manhole(feat, arrLineData, pt, False)

                                    bln_yet_exist = True
                                Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Manhole", Nothing, String.Format("cannot add '{0}' for unknown reason", arrLineData(0)))
                                End If
                            End If
                        Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Manhole", Nothing, String.Format("cannot convert '{0}' to terrain elevation", arrLineData(3)))
                        End If
                    Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Manhole", Nothing, String.Format("cannot convert '{0}' to y-coord", arrLineData(2)))
                    End If
                Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Manhole", Nothing, String.Format("cannot convert '{0}' to x-coord", arrLineData(1)))
                End If

                ' Any row that reached parsing but ended without an updated or added manhole, such
                ' as one with an unparsable coordinate, clears the result; the matching Else
                ' branch has already logged the reason.
                If Not bln_yet_exist Then
                    If bln_result Then : bln_result = False
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Manhole", ex)
        End Try

        Return bln_result
    End Function


    ''' <summary>
    ''' Method updates String Array Data to the feature.
    ''' </summary>
    ''' <param name="feature">Reference to the feature.</param>
    ''' <param name="strData">Data from text file.</param>
    ''' <param name="pt">Manhole coordinates (3D).</param>
    ''' <param name="IsUpdate">Action type: TRUE=update; FALSE=insert new feature.</param>
    ''' <remarks></remarks>
    Private Sub UpdateData_Manhole(ByRef feature As unedtl.IFeature, ByVal strData() As String, ByVal pt As unedtl.unEdPoint, Optional ByVal IsUpdate As Boolean = False)
        ' Writes one parsed row into the feature's DataRow: invert from terrain minus depth, shape
        ' code, width, length, note, subtype, and district and street codes cut from the ID. With
        ' IsUpdate the old and new value of each field is collected into one log entry and the
        ' point geometry is replaced. Any exception, such as an ID shorter than five characters
        ' reaching Substring, is logged and leaves the fields after that point unchanged.
        Try
            If feature Is Nothing Then Return

            Dim int_value As Integer = 0
            Dim dbl_value As Double = 0

            Dim row As DataRow = feature.DataRow

            Dim sb As System.Text.StringBuilder = Nothing
            ' The StringBuilder exists only for updates; every later use of sb is guarded by
            ' IsUpdate because sb is Nothing for new features.
            If IsUpdate Then
                sb = New System.Text.StringBuilder
                sb.AppendLine(String.Format("Manhole {0} already exists:", feature.sellaTiaID))
                sb.AppendLine(String.Format("{0}x={1}, new={2}", ControlChars.Tab, feature.GraphicObject.Vertexes(0).X, pt.X))
                sb.AppendLine(String.Format("{0}y={1}, new={2}", ControlChars.Tab, feature.GraphicObject.Vertexes(0).Y, pt.Y))

                'Be carefull part here
                'Assign new data, maybe existing will be overwrite

            End If

            ' Subtype 100 is the default for every imported manhole and only changes to 300
            ' further down when the note mentions a flap, so re-importing a manhole whose note
            ' lacks that word resets an earlier 300 to 100.
            feature.SubType = 100

            If IsUpdate Then sb.AppendLine(String.Format("{0}terrain={1}, new={2}", ControlChars.Tab, row("teren"), pt.Z))
            row("teren") = pt.Z

            ' Invert level is terrain minus depth, e.g. terrain 245.30 and depth 2.10 give dno
            ' 243.20; when the depth does not parse the stored invert is kept.
            If Double.TryParse(StringToNumber(strData(4)), dbl_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}invert={1}, new={2}", ControlChars.Tab, row("dno"), pt.Z - dbl_value))
                row("dno") = pt.Z - dbl_value
            End If

            ' New features already carry the point in their graphic; for updates the single vertex
            ' is replaced and ExtendsRefresh is called before the graphic is assigned back, so the
            ' manhole moves to the surveyed coordinates.
            If IsUpdate Then
                Dim graphic_obj As unedtl.IGraphicObject = feature.GraphicObject
                Dim pt_lst As New List(Of unedtl.unEdPoint)
                pt_lst.Add(pt)
                graphic_obj.Vertexes = pt_lst
                graphic_obj.ExtendsRefresh()
                feature.GraphicObject = graphic_obj
            End If

            ' Any non-empty shape text sets c_tvar: text containing circle in any letter case
            ' gives 1, everything else gives 2; an empty shape keeps the stored value.
            If strData(5).Length > 0 Then
                'SHAPE
                If strData(5).ToLower.Contains("circle") Then
                    If IsUpdate Then sb.AppendLine(String.Format("{0}shape={1}, new={2}", ControlChars.Tab, row("c_tvar"), 1))
                    row("c_tvar") = 1
                Else
                    If IsUpdate Then sb.AppendLine(String.Format("{0}shape={1}, new={2}", ControlChars.Tab, row("c_tvar"), 2))
                    row("c_tvar") = 2
                End If
            End If

            ' Width and length are stored only when they parse; an unparsable value keeps what the
            ' row already holds.
            If Double.TryParse(StringToNumber(strData(6)), dbl_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}width={1}, new={2}", ControlChars.Tab, row("sirka"), dbl_value))
                row("sirka") = dbl_value
            End If

            If Double.TryParse(StringToNumber(strData(7)), dbl_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}length={1}, new={2}", ControlChars.Tab, row("delka"), dbl_value))
                ' A length below 0.01, zero included, is replaced by the width now in the row,
                ' e.g. width 1.0 with length 0 stores length 1.0; the change report line above
                ' still shows the value from the file.
                If dbl_value < 0.01 Then dbl_value = CDbl(row("sirka"))
                row("delka") = dbl_value
            End If

            ' An empty note keeps the stored note and leaves the subtype at 100; a non-empty one
            ' is stored as given and only its flap test, made on the lower-cased text, affects the
            ' subtype.
            If strData(8).Length > 0 Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}note={1}, new={2}", ControlChars.Tab, row("poznamka"), strData(8)))
                row("poznamka") = strData(8)

                If strData(8).ToLower.Contains("flap") Then
                    If IsUpdate Then sb.AppendLine(String.Format("{0}subtype={1}, new={2}", ControlChars.Tab, feature.SubType, 300))
                    feature.SubType = 300
                Else
                    If IsUpdate Then sb.AppendLine(String.Format("{0}subtype={1}, new={2}", ControlChars.Tab, feature.SubType, 100))
                End If
            End If

            ' The first two characters of the ID, when numeric, give c_district and characters
            ' three to five give c_oblast, e.g. ID 12345 gives district 12 and 345; non-numeric
            ' parts keep the stored values.
            If Integer.TryParse(strData(0).Substring(0, 2), int_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}district={1}, new={2}", ControlChars.Tab, row("c_district"), int_value))
                row("c_district") = int_value
            End If

            If Integer.TryParse(strData(0).Substring(2, 3), int_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}street={1}, new={2}", ControlChars.Tab, row("c_oblast"), int_value))
                row("c_oblast") = int_value
            End If

            ' DATUM records the import time for both new and updated manholes.
            row("DATUM") = Date.Now()

            ' The change report goes through GlobalWriteError, so updates show up in the same log
            ' as import errors.
            If IsUpdate Then GlobalWriteError("unEdImportStructTXT:UpdateData_Manhole", Nothing, sb.ToString)
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:UpdateData_Manhole", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Method reads the input parameter string array and
    ''' converted lines into unEd2 structural system object.
    ''' </summary>
    ''' <param name="arrFileLines">Input string array representating text file content.</param>
    ''' <returns><c>TRUE</c> if all step were carried out successfully
    ''' and no error occured; otherwise <c>FALSE</c>.</returns>
    Private Function ReadStringArray_ZALBETORSewerSurvey_Pipe(ByVal arrFileLines() As String, ByVal strSewerPipeName As String) As Boolean
        ' Same success rule as the manhole reader: set True after the header checks and cleared by
        ' the first row that reaches the node lookup but ends without a pipe.
        Dim bln_result As Boolean = False

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_pipes_table"))

            ' Pipes are stored in k_usek; k_uzel is opened as well because each pipe is drawn
            ' between two existing manhole features and takes missing invert levels from them.
            Dim sTablePipe As unedtl.IFeatureTable = unEdService.Table("k_usek")
            Dim sTableManhole As unedtl.IFeatureTable = unEdService.Table("k_uzel")

            If arrFileLines Is Nothing Then Return bln_result
            If arrFileLines.Length <= 1 Then Return bln_result

            'ID;FROM_ID;TO_ID;DEPTH_U/S;DEPTH_D/S;SHAPE;WIDTH;HEIGHT;MATERIAL[;NOTE]

            Dim strDelimeter As String = ""
            If arrFileLines(1).Contains(ControlChars.Tab) Then
                strDelimeter = ControlChars.Tab
            ElseIf arrFileLines(1).Contains(";") Then
                strDelimeter = ";"
            ElseIf arrFileLines(1).Contains(",") Then
                strDelimeter = ","
            End If

            Dim lstFeatures As List(Of unedtl.IFeature) = Nothing
            Dim arrLineData() As String = Nothing
            Dim intPercentage As Integer = 0

            Dim bln_yet_exist As Boolean = False

            ' The language mark is read once for the whole file and passed down, since it decides
            ' whether rectangular profile names start with OBD or RECT.
            Dim str_lang_mark As String = unEdService.GetLanguageMark

            bln_result = True
            For ctr As Integer = 1 To arrFileLines.Length - 1

                intPercentage = CInt(100 * ctr / arrFileLines.Length)
                unEdService.ProgressValue(intPercentage)

                If arrFileLines(ctr) Is Nothing Then Continue For
                If arrFileLines(ctr).Length <= 0 Then Continue For

                bln_yet_exist = False

                arrLineData = arrFileLines(ctr).Split({strDelimeter}, StringSplitOptions.None)
                ' Nine fields, ID through MATERIAL, are the minimum; UpdateData_Pipe checks the
                ' length itself before reading the optional NOTE at index 9 and the shape
                ' parameters at 10 to 12.
                If arrLineData.Length <= 8 Then Continue For

                If arrLineData(0).Trim.Length <= 0 Then Continue For

                'ID;FROM_ID;TO_ID;DEPTH_U/S;DEPTH_D/S;SHAPE;WIDTH;HEIGHT;MATERIAL[;NOTE]
                arrLineData(0) = arrLineData(0).Trim

                ' FROM_ID and TO_ID are looked up exactly as they stand, without trimming, so
                ' their manholes must already exist in k_uzel; a pipe with a missing node is
                ' logged and clears the result.
                Dim lstPoints As New List(Of unedtl.unEdPoint)
                'Try to find 'from-node'
                If Not sTableManhole.Feature(arrLineData(1)) Is Nothing Then
                    ' The pipe's two vertexes are new points built from the node vertexes, so they
                    ' carry the node Z that UpdateData_Pipe subtracts the depths from.
                    lstPoints.Add(New unedtl.unEdPoint(sTableManhole.Feature(arrLineData(1)).GraphicObject.Vertexes(0)))

                    'Try to find 'to-node'
                    If Not sTableManhole.Feature(arrLineData(2)) Is Nothing Then
                        lstPoints.Add(New unedtl.unEdPoint(sTableManhole.Feature(arrLineData(2)).GraphicObject.Vertexes(0)))

                        ' An existing pipe is recognised by a single k_usek feature with the same
                        ' unedid; it gets the new geometry and data and is marked as selected.
                        lstFeatures = sTablePipe.SelectFeatures(String.Format("unedid='{0}'", arrLineData(0).Replace("'", "''")))
                        If Not lstFeatures Is Nothing Then
                            If lstFeatures.Count = 1 Then
                                bln_yet_exist = True

                                UpdateData_Pipe(lstFeatures(0), sTablePipe, sTableManhole, arrLineData, lstPoints, str_lang_mark, strSewerPipeName, True)

                                lstFeatures(0).Selected = True
                            End If
                        End If

                        If Not bln_yet_exist Then
                            'add new feature
                            Dim graphic As unedtl.IGraphicObject = objFactory.GetNewGraphicObject(unedtl.enumGraphicObjectType.UsekObjekt, lstPoints)
                            Dim graphicStyle As unedtl.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(unedtl.enumGraphicObjectType.UsekObjekt)
                            Dim feat As unedtl.IFeature = objFactory.GetNewFeature(graphic, ctr, arrLineData(0))
                            feat.Style = graphicStyle
                            sTablePipe.FeatureAdd(feat)

                            If Not feat Is Nothing Then
                                ' Data, connections, line name, length and slope are set after
                                ' FeatureAdd through the same routine used for updates, only
                                ' without the change report.
                                UpdateData_Pipe(feat, sTablePipe, sTableManhole, arrLineData, lstPoints, str_lang_mark, strSewerPipeName, False)

                                bln_yet_exist = True
                            Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Pipe", Nothing, String.Format("pipe '{0}' the most probably already exists", arrLineData(0)))
                            End If
                        End If
                    Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Pipe", Nothing, String.Format("TO manhole '{0}' does not exist", arrLineData(2)))
                    End If
                Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Pipe", Nothing, String.Format("FROM manhole '{0}' does not exist", arrLineData(1)))
                End If

                ' Rows with a missing node or a failed add clear the result; rows skipped earlier
                ' by Continue For do not.
                If Not bln_yet_exist Then
                    If bln_result Then : bln_result = False
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:ReadStringArray_ZALBETORSewerSurvey_Pipe", ex)
        End Try

        Return bln_result
    End Function

    ''' <summary>
    ''' Method updates String Array Data to the feature.
    ''' </summary>
    ''' <param name="feature">Reference to the feature.</param>
    ''' <param name="sTableUsek">Feature table 'k_usek'.</param>
    ''' <param name="sTableUzel">Feature table 'k_uzel'.</param>
    ''' <param name="strData">Data from text file.</param>
    ''' <param name="pt_list">Polyline vertex list (2 points: begin-node, end-node).</param>
    ''' <param name="IsUpdate">Action type: TRUE=update; FALSE=insert new feature.</param>
    ''' <remarks></remarks>
    Private Sub UpdateData_Pipe(ByRef feature As unedtl.IFeature, ByRef sTableUsek As unedtl.IFeatureTable, ByRef sTableUzel As unedtl.IFeatureTable,
                                   ByVal strData() As String, ByVal pt_list As List(Of unedtl.unEdPoint), ByVal language_mark As String,
                                   ByVal strSewerPipeName As String, Optional ByVal IsUpdate As Boolean = False)
        ' Derives a pipe's invert levels, profile, material, note, node connections, sewer line,
        ' length, slope and district codes from one row and writes them into its DataRow. Shape
        ' parameters come from optional columns 10 to 12, with defaults derived from the width,
        ' and non-standard shapes get a generated profile through CheckAndGetAtypicalProfileName.
        ' An exception is logged and stops the remaining assignments.
        Try
            If feature Is Nothing Then Return

            Dim int_value As Integer = 0
            Dim dbl_value_03 As Double = 0

            Dim dbl_trapezoid_top_width As Double = 0
            Dim dbl_basket_arc_width As Double = 0
            Dim dbl_horseshoe_bottom As Double = 0

            ' NaN marks an invert the row did not supply; further down it is filled from the
            ' node's dno, and the slope uses whichever value ends up here.
            Dim dbl_start_bottom_q As Double = Double.NaN
            Dim dbl_end_bottom_q As Double = Double.NaN

            ' Width and height stay NaN unless columns 6 and 7 parse, which is how each shape
            ' branch decides whether it has enough data to name a profile.
            Dim dbl_sewer_width As Double = Double.NaN
            Dim dbl_sewer_height As Double = Double.NaN

            Dim row As DataRow = feature.DataRow

            Dim sb As System.Text.StringBuilder = Nothing
            If IsUpdate Then
                sb = New System.Text.StringBuilder
                sb.AppendLine(String.Format("Pipe {0} already exists:", feature.sellaTiaID))
                sb.AppendLine(String.Format("{0}from={1}, new={2}", ControlChars.Tab, feature.FromConnection.FeatureID, strData(1)))
                sb.AppendLine(String.Format("{0}to={1}, new={2}", ControlChars.Tab, feature.ToConnection.FeatureID, strData(2)))

                'Be carefull part here
                'Assign new data, maybe existing will be overwrite

            End If

            ' The inflow invert is the FROM node point's Z minus the upstream depth; the manhole
            ' import sets that Z to the terrain, so terrain 245.30 and depth 2.40 give vtok
            ' 242.90.
            If Double.TryParse(StringToNumber(strData(3)), dbl_value_03) Then
                dbl_start_bottom_q = pt_list(0).Z - dbl_value_03
                If IsUpdate Then sb.AppendLine(String.Format("{0}inflow={1}, new={2}", ControlChars.Tab, row("vtok"), dbl_start_bottom_q))
                row("vtok") = dbl_start_bottom_q
            End If

            ' The outflow invert uses the TO node in the same way, with the downstream depth from
            ' column 4.
            If Double.TryParse(StringToNumber(strData(4)), dbl_value_03) Then
                dbl_end_bottom_q = pt_list(1).Z - dbl_value_03
                If IsUpdate Then sb.AppendLine(String.Format("{0}outflow={1}, new={2}", ControlChars.Tab, row("vytok"), dbl_end_bottom_q))
                row("vytok") = dbl_end_bottom_q
            End If

            ' Only updates replace the vertexes; the list holds the two points built from the
            ' current FROM and TO nodes.
            If IsUpdate Then
                Dim graphic_obj As unedtl.IGraphicObject = feature.GraphicObject
                graphic_obj.Vertexes = pt_list
                graphic_obj.ExtendsRefresh()
                feature.GraphicObject = graphic_obj
            End If

            Dim str_profile_name As String = String.Empty
            ' Profile data is only touched when the shape text is non-empty. The tests are
            ' substring matches on the lower-cased text and run in order, so the first match wins:
            ' a text such as inv-trapezoid contains trapezoid and takes that branch. A shape
            ' matching no keyword falls to the last branch.
            If strData(5).Length > 0 Then
                If Double.TryParse(StringToNumber(strData(6)), dbl_value_03) Then
                    dbl_sewer_width = dbl_value_03
                End If
                If Double.TryParse(StringToNumber(strData(7)), dbl_value_03) Then
                    dbl_sewer_height = dbl_value_03
                End If

                ' Circular profiles use the height for both dimensions; the width column is not
                ' used.
                If strData(5).ToLower.Contains("circle") Then
                    row("c_profil_typ") = 1

                    If Not Double.IsNaN(dbl_sewer_height) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_height

                        ' The name is the diameter in millimetres, e.g. height 0.3 gives DN300;
                        ' CInt rounds to the nearest whole number.
                        str_profile_name = String.Format("DN{0}", CInt(1000 * dbl_sewer_height))
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("rectangle") OrElse strData(5).ToLower.Contains("square") Then
                    ' Rectangles and squares take profile type 4 and get dimensions and a name
                    ' only when both width and height parsed; otherwise only the type is written.
                    row("c_profil_typ") = 4

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        If language_mark.Equals("CS") Then
                            ' The CS language mark gives the OBD prefix, any other mark RECT:
                            ' width 1.2 and height 0.8 give OBD1200/800 or RECT1200/800.
                            str_profile_name = String.Format("OBD{0}/{1}", CInt(1000 * dbl_sewer_width), CInt(1000 * dbl_sewer_height))
                        Else
                            str_profile_name = String.Format("RECT{0}/{1}", CInt(1000 * dbl_sewer_width), CInt(1000 * dbl_sewer_height))
                        End If

                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("basket") OrElse strData(5).ToLower.Contains("arch") Then
                    ' Basket and arch shapes, like the other atypical shapes below, store profile
                    ' type 0 and a generated profile name.
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        ' The arc parameter defaults to half the width, e.g. 0.6 for width 1.2. It
                        ' is reset after a failed TryParse because TryParse writes 0 into its
                        ' output on failure; a missing or empty column 10 keeps the default
                        ' directly.
                        dbl_basket_arc_width = dbl_sewer_width / 2
                        If strData.Length > 10 AndAlso strData(10).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(10)), dbl_basket_arc_width) Then
                            dbl_basket_arc_width = dbl_sewer_width / 2
                        End If

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height,
                                                                          dbl_basket_arc_width)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("trapezoid") Then
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        ' The trapezoid parameter in column 11 defaults to two thirds of the
                        ' width, e.g. width 1.5 gives 1.0, and is passed in the fifth argument,
                        ' which CheckAndGetAtypicalProfileName labels BW.
                        dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        If strData.Length > 11 AndAlso strData(11).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(11)), dbl_trapezoid_top_width) Then
                            dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        End If

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height,
                                                                          Double.NaN,
                                                                          dbl_trapezoid_top_width)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("inv-trap") Then
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        ' Inverted trapezoids read their parameter from column 12 instead and pass
                        ' it in the sixth argument; the profile factory receives it as the first
                        ' dimension, with the width in third place.
                        If strData.Length > 12 AndAlso strData(12).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(12)), dbl_trapezoid_top_width) Then
                            dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        End If

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height,
                                                                          Double.NaN,
                                                                          Double.NaN,
                                                                          dbl_trapezoid_top_width)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("cupcake") Then
                    ' Cupcake shapes combine both parameters: the arc from column 10 and the
                    ' trapezoid width from column 11, each with the same defaults as above.
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        dbl_basket_arc_width = dbl_sewer_width / 2
                        If strData.Length > 10 AndAlso strData(10).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(10)), dbl_basket_arc_width) Then
                            dbl_basket_arc_width = dbl_sewer_width / 2
                        End If

                        dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        If strData.Length > 11 AndAlso strData(11).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(11)), dbl_trapezoid_top_width) Then
                            dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        End If

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height,
                                                                          dbl_basket_arc_width,
                                                                          dbl_trapezoid_top_width)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("bell") Then
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        dbl_basket_arc_width = dbl_sewer_width / 2
                        If strData.Length > 10 AndAlso strData(10).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(10)), dbl_basket_arc_width) Then
                            dbl_basket_arc_width = dbl_sewer_width / 2
                        End If

                        dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        ' The bell takes its trapezoid width from column 12 and passes it in the
                        ' sixth argument, the same slot the inverted trapezoid uses.
                        If strData.Length > 12 AndAlso strData(12).Length > 0 AndAlso Not Double.TryParse(StringToNumber(strData(12)), dbl_trapezoid_top_width) Then
                            dbl_trapezoid_top_width = 2 * dbl_sewer_width / 3
                        End If

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height,
                                                                          dbl_basket_arc_width,
                                                                          Double.NaN,
                                                                          dbl_trapezoid_top_width)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("horseshoe") Then
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        ' Horseshoe parameters have no defaults: columns 10 and 11 must both parse
                        ' to be passed, column 12 adds a bottom value, and otherwise the profile
                        ' is named and built from width and height alone. The length test comes
                        ' first, so short rows never index past the array.
                        If strData.Length > 11 AndAlso Double.TryParse(StringToNumber(strData(10)), dbl_basket_arc_width) AndAlso
                            Double.TryParse(StringToNumber(strData(11)), dbl_trapezoid_top_width) Then
                            If strData.Length > 12 AndAlso Double.TryParse(StringToNumber(strData(12)), dbl_horseshoe_bottom) Then
                                str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                                  dbl_sewer_width,
                                                                                  dbl_sewer_height,
                                                                                  dbl_basket_arc_width,
                                                                                  dbl_trapezoid_top_width,
                                                                                  dbl_horseshoe_bottom)
                            Else : str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                                     dbl_sewer_width,
                                                                                     dbl_sewer_height,
                                                                                     dbl_basket_arc_width,
                                                                                     dbl_trapezoid_top_width)
                            End If
                        Else : str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                                 dbl_sewer_width,
                                                                                 dbl_sewer_height)
                        End If
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf strData(5).ToLower.Contains("egg") Then
                    row("c_profil_typ") = 0

                    If Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                        row("vyska") = dbl_sewer_height
                        row("sirka") = dbl_sewer_width

                        str_profile_name = CheckAndGetAtypicalProfileName(strData(5).ToLower,
                                                                          dbl_sewer_width,
                                                                          dbl_sewer_height)
                        If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                        row("c_profil_nazev") = str_profile_name
                    End If
                ElseIf Not Double.IsNaN(dbl_sewer_height) AndAlso Not Double.IsNaN(dbl_sewer_width) Then
                    ' A shape text matching no keyword is classified by its dimensions when both
                    ' parsed: equal values give a circular DN profile of type 1, different ones a
                    ' rectangle of type 4, e.g. 0.6 by 0.6 gives DN600.
                    row("vyska") = dbl_sewer_height
                    row("sirka") = dbl_sewer_width

                    If dbl_sewer_height <> dbl_sewer_width Then
                        row("c_profil_typ") = 4

                        If language_mark.Equals("CS") Then
                            str_profile_name = String.Format("OBD{0}/{1}", CInt(1000 * dbl_sewer_width), CInt(1000 * dbl_sewer_height))
                        Else
                            str_profile_name = String.Format("RECT{0}/{1}", CInt(1000 * dbl_sewer_width), CInt(1000 * dbl_sewer_height))
                        End If
                    Else
                        row("c_profil_typ") = 1

                        str_profile_name = String.Format("DN{0}", CInt(1000 * dbl_sewer_height))
                    End If

                    If IsUpdate Then sb.AppendLine(String.Format("{0}profile={1}, new={2}", ControlChars.Tab, row("c_profil_nazev"), str_profile_name))
                    row("c_profil_nazev") = str_profile_name
                End If
            End If

            ' Material is stored lower-cased, so Concrete and CONCRETE end up as the same value.
            If strData(8).Length > 0 Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}material={1}, new={2}", ControlChars.Tab, row("c_material"), strData(8).ToLower))
                row("c_material") = strData(8).ToLower
            End If

            ' Column 9 is optional; without it the note records the raw depth texts, e.g. UD=2.40
            ' DD=2.10. A nine-column sheet from the Excel import yields a tenth, empty field,
            ' because ReadDataTableIntoStringArray appends a separator after the last cell, so
            ' such rows get this fallback note.
            If strData.Length > 9 AndAlso strData(9).Length > 0 Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}note={1}, new={2}", ControlChars.Tab, row("poznamka"), strData(9)))
                row("poznamka") = strData(9)
            Else
                'CAL_UPSTREAM_INVERT_LEVEL
                'CAL_DOWNSTREAM_INVERT_LEVEL
                If IsUpdate Then sb.AppendLine(String.Format("{0}note={1}, new={2}", ControlChars.Tab, row("poznamka"), String.Format("UD={0} DD={1}", strData(3), strData(4))))
                row("poznamka") = String.Format("UD={0} DD={1}", strData(3), strData(4))
            End If

            ' Connections are replaced on every import with the nodes named in the row, by their
            ' untrimmed IDs.
            feature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", strData(1))
            feature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", strData(2))

            ' Every pipe written by this call, updated ones included, is assigned to the current
            ' sewer line.
            row("c_stoka") = strSewerPipeName

            ' A depth that did not parse leaves the invert NaN, and the node's stored dno is used
            ' instead when present; if both are missing the value stays NaN and so does the slope.
            If Double.IsNaN(dbl_start_bottom_q) AndAlso Not IsDBNull(sTableUzel.Feature(strData(1)).DataRow("dno")) Then dbl_start_bottom_q = CDbl(sTableUzel.Feature(strData(1)).DataRow("dno"))
            If Double.IsNaN(dbl_end_bottom_q) AndAlso Not IsDBNull(sTableUzel.Feature(strData(2)).DataRow("dno")) Then dbl_end_bottom_q = CDbl(sTableUzel.Feature(strData(2)).DataRow("dno"))

            ' The stored length is the distance between the two node points as computed by
            ' PointToPointDistance, not a value from the file.
            dbl_value_03 = unEdImportMath.PointToPointDistance(sTableUzel.Feature(strData(1)).GraphicObject.Vertexes(0),
                                                               sTableUzel.Feature(strData(2)).GraphicObject.Vertexes(0))

            ' Rounded to two decimals, so 50.004 is stored as 50.0.
            row("delka") = Math.Round(dbl_value_03, 2)

            ' Slope is the invert drop divided by the length, in per mille: 242.90 minus 242.50
            ' over 50 m is 0.008, stored as 8. A negative result means the outflow lies higher
            ' than the inflow.
            dbl_value_03 = (dbl_start_bottom_q - dbl_end_bottom_q) / dbl_value_03
            row("sklon") = Math.Round(1000 * dbl_value_03, 2)

            ' District and street codes come from the pipe ID exactly as for manholes: an ID
            ' starting 12345 gives 12 and 345.
            If Integer.TryParse(strData(0).Substring(0, 2), int_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}district={1}, new={2}", ControlChars.Tab, row("c_district"), int_value))
                row("c_district") = int_value
            End If

            If Integer.TryParse(strData(0).Substring(2, 3), int_value) Then
                If IsUpdate Then sb.AppendLine(String.Format("{0}street={1}, new={2}", ControlChars.Tab, row("c_oblast"), int_value))
                row("c_oblast") = int_value
            End If

            row("DATUM") = Date.Now()

            ' Updates log one block listing the old and new values of the fields that were
            ' written.
            If IsUpdate Then GlobalWriteError("unEdImportStructTXT:UpdateData_Pipe", Nothing, sb.ToString)
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:UpdateData_Pipe", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Method checks and gets an atypical profile name.
    ''' </summary>
    ''' <param name="type">Profile type.</param>
    ''' <param name="width">Width of profile.</param>
    ''' <param name="height">Height of profile.</param>
    ''' <param name="geom_param_1">Additional geometry parameter.</param>
    ''' <param name="geom_param_2">Additional geometry parameter.</param>
    ''' <param name="geom_param_3">Additional geometry parameter.</param>
    ''' <returns>An atypical profile name.</returns>
    Private Function CheckAndGetAtypicalProfileName(ByVal type As String,
                                                    ByVal width As Double,
                                                    ByVal height As Double,
                                                    Optional ByVal geom_param_1 As Double = Double.NaN,
                                                    Optional ByVal geom_param_2 As Double = Double.NaN,
                                                    Optional ByVal geom_param_3 As Double = Double.NaN) As String
        ' Builds a profile name from the shape keyword and its dimensions in millimetres. When
        ' c_profil_nazev has no profile under that name yet, it creates the geometry through the
        ' HydraVyp profile factory and inserts it as a WKB polygon. The name is the key, so two
        ' pipes whose dimensions round to the same millimetres share one profile. The parameter
        ' slots are shared across shapes: param 1 holds the arc, param 2 the trapezoid or
        ' horseshoe width, and param 3 the inverted-trapezoid or bell width or the horseshoe
        ' bottom.
        Dim str_profile_name As String = String.Empty

        If type.Contains("basket") OrElse type.Contains("arch") Then
            ' Example: width 1.2, height 1.0 and arc 0.6 give BASKET≈1200/1000TR600. The keyword
            ' order matches UpdateData_Pipe, so the same text chooses the same branch here.
            str_profile_name = String.Format("BASKET≈{0}/{1}TR{2}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_1))
        ElseIf type.Contains("trapezoid") Then
            str_profile_name = String.Format("TRAP≈{0}/{1}BW{2}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_2))
        ElseIf type.Contains("inv-trap") Then
            str_profile_name = String.Format("INV_TRAP≈{0}/{1}TW{2}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_3))
        ElseIf type.Contains("cupcake") Then
            ' Cupcake names list the trapezoid width before the arc: width 1.5, height 1.2, param
            ' 2 of 1.0 and param 1 of 0.75 give CUPCAKE≈1500/1200BW1000TR750.
            str_profile_name = String.Format("CUPCAKE≈{0}/{1}BW{2}TR{3}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_2), CInt(1000 * geom_param_1))
        ElseIf type.Contains("bell") Then
            str_profile_name = String.Format("BELL≈{0}/{1}TW{2}TR{3}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_3), CInt(1000 * geom_param_1))
        ElseIf type.Contains("horseshoe") Then
            ' With no extra parameters the name holds only width and height; the geometry defaults
            ' computed further down are not reflected in it.
            If Double.IsNaN(geom_param_1) AndAlso Double.IsNaN(geom_param_2) AndAlso Double.IsNaN(geom_param_3) Then
                str_profile_name = String.Format("HORSESHOE≈{0}/{1}", CInt(1000 * width), CInt(1000 * height))
            Else
                If Double.IsNaN(geom_param_3) Then
                    str_profile_name = String.Format("HORSESHOE≈{0}/{1}W{2}T{3}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_2), CInt(1000 * geom_param_1))
                Else
                    str_profile_name = String.Format("HORSESHOE≈{0}/{1}W{2}T{3}B{4}", CInt(1000 * width), CInt(1000 * height), CInt(1000 * geom_param_2), CInt(1000 * geom_param_1), CInt(1000 * geom_param_3))
                End If
            End If
        ElseIf type.Contains("egg") Then
            str_profile_name = String.Format("EGG≈{0}/{1}", CInt(1000 * width), CInt(1000 * height))
        End If

        'Inserting new profile
        Dim sTable As unedtl.IFeatureTable = unEdService.Table("c_profil_nazev")
        Dim ref_profile_width As Double = 0
        Dim ref_profile_height As Double = 0

        ' The reference width and height are filled by ProfileAlreadyExists but not used
        ' afterwards; geometry is only built when the name is new.
        If Not ProfileAlreadyExists(sTable, str_profile_name, ref_profile_width, ref_profile_height) Then
            Dim profile As New HydraVyp.Profile.Profile

            Dim arr_xy() As Double = Nothing
            Dim arr_z() As Double = Nothing

            ' A value of 1 selects the polygon encoding below.
            Dim int_reference As Integer = 1    'Top

            If type.Contains("basket") OrElse type.Contains("arch") Then
                ' The factory calls receive the same dimensions as the name, in metres.
                profile.Factory.Create_Rectangle_EllipticSegmentTop(width, height, geom_param_1)
            ElseIf type.Contains("trapezoid") Then
                profile.Factory.Create_Trapezoid(width, height, geom_param_2)
            ElseIf type.Contains("inv-trap") Then
                ' For the inverted trapezoid and the bell, the extra parameter and the width swap
                ' places in the factory call, so the width from the file becomes the factory's
                ' third dimension.
                profile.Factory.Create_Trapezoid(geom_param_3, height, width)
            ElseIf type.Contains("cupcake") Then
                profile.Factory.Create_TrapezoidWithEllipticSegmentTop(width, height, geom_param_2, geom_param_1)
            ElseIf type.Contains("bell") Then
                profile.Factory.Create_TrapezoidWithEllipticSegmentTop(geom_param_3, height, width, geom_param_1)
            ElseIf type.Contains("horseshoe") Then
                If Double.IsNaN(geom_param_1) AndAlso Double.IsNaN(geom_param_2) AndAlso Double.IsNaN(geom_param_3) Then
                    ' A square horseshoe uses the factory's standard horseshoe, built from the
                    ' width alone.
                    If width = height Then
                        profile.Factory.Create_Horseshoe_Standard(width)
                    Else
                        ' For a non-square horseshoe without parameters, defaults are derived from
                        ' the height h: param 3 = h(1 - (1+√7)/4) ≈ 0.0886h, param 2 = 2h·√(1 - (1
                        ' - param3/h)²) ≈ 0.8229h, and param 1 is half the width; h = 1.0 and
                        ' width 1.2 give 0.0886, 0.8229 and 0.6.
                        geom_param_3 = height * (1 - (1 + Math.Sqrt(7)) / 4)
                        geom_param_2 = 2 * height * Math.Sqrt(1 - (1 - geom_param_3 / height) ^ 2)
                        geom_param_1 = width / 2
                        profile.Factory.Create_TrapezoidWithCircleSegmentTopAndBottom(width, height, geom_param_2, geom_param_1, geom_param_3)
                    End If
                ElseIf Double.IsNaN(geom_param_3) Then
                    profile.Factory.Create_TrapezoidWithCircleSegmentTop(width, height, geom_param_2, geom_param_1)
                Else
                    profile.Factory.Create_TrapezoidWithCircleSegmentTopAndBottom(width, height, geom_param_2, geom_param_1, geom_param_3)
                End If
            ElseIf type.Contains("egg") Then
                profile.Factory.Create_Egg_Universal(width, height)
            End If

            ' GetProfileDefinition returns the outline as two coordinate arrays; the length of
            ' arr_xy sets the size of the byte buffer.
            profile.Factory.GetProfileDefinition(arr_xy, arr_z)

            Dim n As Integer = 0
            Dim arr_profile_data() As Byte = New Byte() {}
            If int_reference = 1 Then
                ' The buffer size matches a single-ring WKB polygon: 9 bytes for byte order,
                ' geometry type and ring count, 4 for the point count and 16 per point for two
                ' doubles, so 40 points need 653 bytes. n is reset to 0 before the writer is
                ' called.
                n = 9 + (4 + arr_xy.Length * 16)
                ReDim arr_profile_data(n - 1)
                n = 0
                SetWKBPolygonToByteArray(arr_xy, arr_z, n, arr_profile_data)
            ElseIf int_reference = 2 Then
                n = 9 + arr_xy.Length * 16
                ReDim arr_profile_data(n - 1)
                n = 0
                SetWKBLineStringToByteArray(arr_z, arr_xy, n, arr_profile_data)
            End If

            ' The new profile is stored under the generated name together with the lower-cased
            ' shape text and the outer width and height.
            InsertNewProfile(sTable, str_profile_name, type, width, height, arr_profile_data)
        End If

        ' The name is returned whether the profile was just inserted or already existed.
        Return str_profile_name
    End Function

    ''' <summary>
    ''' Reads a workbook with a manhole sheet and a pipe sheet through the Jet or ACE OLE DB
    ''' provider and feeds both into the same readers as the text import. Each sheet becomes
    ''' semicolon-joined lines whose first entry is the sheet's first row, which the readers treat
    ''' as the header. The sewer line name comes from the workbook file name, so a workbook already
    ''' registered in c_stoka is not imported again.
    ''' </summary>
    Friend Function OpenZALBETORSewerSurveyExcelFile_OLEDB(ByVal strExcelFile As String) As Boolean
        Dim bln_result As Boolean = False
        Dim database_connection As String = String.Empty

        Dim flInfo As New System.IO.FileInfo(strExcelFile)
        ' Jet handles .xls and ACE handles .xlsx. HDR=NO returns the header row as data, which the
        ' readers skip as entry 0, and IMEX=1 makes the driver read mixed-type columns as text.
        If flInfo.Extension.ToLower.Equals(".xls") Then
            database_connection = "Provider=Microsoft.Jet.OLEDB.4.0; " & _
                                  "Data Source='" & strExcelFile & "';" & _
                                  "Extended Properties=" & Chr(34) & _
                                  "Excel 8.0;HDR=NO;IMEX=1;" & _
                                  "MAXSCANROWS=0;" & Chr(34)
        ElseIf flInfo.Extension.ToLower.Equals(".xlsx") Then
            database_connection = "Provider=Microsoft.ACE.OLEDB.12.0; " & _
                                  "Data Source='" & strExcelFile & "';" & _
                                  "Extended Properties=" & Chr(34) & _
                                  "Excel 12.0;HDR=NO;IMEX=1;" & _
                                  "MAXSCANROWS=0;" & Chr(34)
        End If

        Dim dbConOLEDBConnection As New OleDbConnection(database_connection)
        ' The connection is opened before the Try, so a failure to open is not logged here and
        ' reaches the caller; once it is open, the Finally block closes and disposes it.
        dbConOLEDBConnection.Open()
        Try
            'get a list of sheet names from workbook
            Dim arr_restrict() As Object = {Nothing, Nothing, Nothing, "TABLE"}
            ' The fourth restriction limits the schema rows to entries of type TABLE.
            Dim sheet_list As DataTable = dbConOLEDBConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, arr_restrict)

            'get sheet name (!!! doesn't matter if sheet doesn't have any data !!!)
            Dim manhole_sheet As String = String.Empty
            Dim pipe_sheet As String = String.Empty
            ' The first sheet whose name contains manhole and the first whose name contains pipe
            ' are used, in schema order; a name containing both words counts as the manhole sheet.
            For Each sheet_row As DataRow In sheet_list.Rows
                If sheet_row("TABLE_NAME").ToString.ToLower.Contains("manhole") Then
                    If manhole_sheet.Length < 1 Then manhole_sheet = sheet_row("TABLE_NAME").ToString
                ElseIf sheet_row("TABLE_NAME").ToString.ToLower.Contains("pipe") Then
                    If pipe_sheet.Length < 1 Then pipe_sheet = sheet_row("TABLE_NAME").ToString
                End If
            Next

            ' Nothing is imported unless both sheets exist; the result then stays False without
            ' any message.
            If manhole_sheet.Length > 0 AndAlso pipe_sheet.Length > 0 Then
                Dim str_sewer_pipe_name As String = CheckAndGetSewerPipeLineName(strExcelFile)

                If str_sewer_pipe_name.Length > 0 Then
                    Dim arrFileLines() As String = Nothing
                    Dim sheet_datatable As DataTable

                    sheet_datatable = New DataTable
                    ' The manhole sheet needs at least 8 columns; with the separator
                    ' ReadDataTableIntoStringArray adds after every cell, 8 columns give the 9
                    ' fields the manhole reader requires.
                    FillDataTable(dbConOLEDBConnection, manhole_sheet, sheet_datatable, True)
                    If Not sheet_datatable Is Nothing Then
                        If sheet_datatable.Columns.Count >= 8 Then
                            ' ReDim with Rows.Count as the upper bound makes the array one entry
                            ' longer than the rows; that last entry stays Nothing and the readers
                            ' skip it.
                            ReDim arrFileLines(sheet_datatable.Rows.Count)
                            ReadDataTableIntoStringArray(sheet_datatable, arrFileLines)
                            bln_result = ReadStringArray_ZALBETORSewerSurvey_Manhole(arrFileLines)
                            If Not bln_result Then GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile_OLEDB", Nothing,
                                                                    str_sewer_pipe_name & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_manhole_data_import"))
                        End If
                        sheet_datatable.Dispose() : sheet_datatable = Nothing
                    End If

                    sheet_datatable = New DataTable
                    FillDataTable(dbConOLEDBConnection, pipe_sheet, sheet_datatable)
                    If Not sheet_datatable Is Nothing Then
                        ' Pipes are read even when the manhole import reported errors; with both
                        ' run, bln_result holds the pipe outcome, and when the pipe sheet has
                        ' fewer than 9 columns it keeps the manhole outcome.
                        If sheet_datatable.Columns.Count >= 9 Then
                            ReDim arrFileLines(sheet_datatable.Rows.Count)
                            ReadDataTableIntoStringArray(sheet_datatable, arrFileLines)
                            bln_result = ReadStringArray_ZALBETORSewerSurvey_Pipe(arrFileLines, str_sewer_pipe_name)
                            If Not bln_result Then GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile_OLEDB", Nothing,
                                                                    str_sewer_pipe_name & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_pipe_data_import"))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile_OLEDB", ex)
        Finally
            ' Closing in Finally releases the workbook even when an exception was logged above.
            dbConOLEDBConnection.Close()
            dbConOLEDBConnection.Dispose()
            dbConOLEDBConnection = Nothing
        End Try

        Return bln_result
    End Function

    ''' <summary>
    ''' The Excel-file option of the form: the same import as OpenZALBETORSewerSurveyExcelFile_OLEDB, with
    ''' the workbook (.xlsx) read by ClosedXML. A sheet's used range is read cell by cell as the text
    ''' the cell shows, the header row included, as HDR=NO and IMEX=1 read it.
    ''' </summary>
    Friend Function OpenZALBETORSewerSurveyExcelFile(ByVal strExcelFile As String) As Boolean
        ' Unlike the OLE DB reader, a workbook that cannot be opened is logged here instead of
        ' reaching the caller.
        Dim bln_result As Boolean = False
        Try
            ' Using disposes the workbook when reading ends, including after an exception.
            Using workbook As New ClosedXML.Excel.XLWorkbook(strExcelFile)
                Dim manhole_sheet As ClosedXML.Excel.IXLWorksheet = Nothing
                Dim pipe_sheet As ClosedXML.Excel.IXLWorksheet = Nothing
                ' Sheet selection follows the OLE DB reader: the first manhole and the first pipe
                ' sheet by name, with a name holding both words counting as manhole.
                For Each sheet As ClosedXML.Excel.IXLWorksheet In workbook.Worksheets
                    If sheet.Name.ToLower.Contains("manhole") Then
                        If manhole_sheet Is Nothing Then manhole_sheet = sheet
                    ElseIf sheet.Name.ToLower.Contains("pipe") Then
                        If pipe_sheet Is Nothing Then pipe_sheet = sheet
                    End If
                Next

                If manhole_sheet IsNot Nothing AndAlso pipe_sheet IsNot Nothing Then
                    Dim str_sewer_pipe_name As String = CheckAndGetSewerPipeLineName(strExcelFile)
                    If str_sewer_pipe_name.Length > 0 Then
                        Dim arrFileLines() As String = Nothing
                        ' An empty sheet yields a table with no columns and is skipped by the
                        ' column count check.
                        Dim sheet_datatable As DataTable = GetSheetDataTable(manhole_sheet)
                        If sheet_datatable.Columns.Count >= 8 Then
                            ReDim arrFileLines(sheet_datatable.Rows.Count)
                            ReadDataTableIntoStringArray(sheet_datatable, arrFileLines)
                            bln_result = ReadStringArray_ZALBETORSewerSurvey_Manhole(arrFileLines)
                            If Not bln_result Then GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile", Nothing,
                                                                    str_sewer_pipe_name & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_manhole_data_import"))
                        End If

                        sheet_datatable = GetSheetDataTable(pipe_sheet)
                        If sheet_datatable.Columns.Count >= 9 Then
                            ReDim arrFileLines(sheet_datatable.Rows.Count)
                            ReadDataTableIntoStringArray(sheet_datatable, arrFileLines)
                            bln_result = ReadStringArray_ZALBETORSewerSurvey_Pipe(arrFileLines, str_sewer_pipe_name)
                            If Not bln_result Then GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile", Nothing,
                                                                    str_sewer_pipe_name & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_pipe_data_import"))
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:OpenZALBETORSewerSurveyExcelFile", ex)
        End Try

        Return bln_result
    End Function

    ''' <summary>
    ''' Copies a sheet's used range into an untyped DataTable with one column per range column, so
    ''' the rows can go through ReadDataTableIntoStringArray like the OLE DB table.
    ''' </summary>
    Private Function GetSheetDataTable(ByVal sheet As ClosedXML.Excel.IXLWorksheet) As DataTable
        Dim sheet_datatable As New DataTable
        ' RangeUsed spans from the first to the last used cell, so leading empty rows and columns
        ' are dropped and the first used row becomes entry 0, which the readers skip; a sheet
        ' without used cells gives Nothing and an empty table.
        Dim used_range As ClosedXML.Excel.IXLRange = sheet.RangeUsed()
        If used_range Is Nothing Then Return sheet_datatable
        For c As Integer = 1 To used_range.ColumnCount
            sheet_datatable.Columns.Add()
        Next
        For r As Integer = 1 To used_range.RowCount
            Dim values(used_range.ColumnCount - 1) As Object
            For c As Integer = 1 To used_range.ColumnCount
                ' Cell(r, c) is 1-based and relative to the used range; GetFormattedString returns
                ' the text as the cell displays it, so numbers keep the sheet's formatting and
                ' every value is a string.
                values(c - 1) = used_range.Cell(r, c).GetFormattedString()
            Next
            sheet_datatable.Rows.Add(values)
        Next
        Return sheet_datatable
    End Function

    ''' <summary>
    ''' Method checks and gets a sewer pipe line name.
    ''' </summary>
    ''' <param name="strFileName">Text file name.</param>
    ''' <returns>The sewer pipe line name.</returns>
    Private Function CheckAndGetSewerPipeLineName(ByVal strFileName As String) As String
        'CREATE TABLE [c_stoka]([nazev] TEXT NOT NULL, [popis] TEXT NOT NULL, [barva] INTEGER NOT NULL DEFAULT (255), PRIMARY KEY([nazev]));

        Dim flInfo As New System.IO.FileInfo(strFileName)
        ' The name is the file or folder name without its extension: a folder named L12 gives L12,
        ' and a workbook Line_12.xlsx gives Line_12.
        Dim strItemName As String = flInfo.Name.Substring(0, flInfo.Name.Length - flInfo.Extension.Length)
        Dim tb_senuor_line As unedtl.IFeatureTable = unEdService.Table("c_stoka")
        ' Quotes are doubled for the DataTable.Select expression; nazev is the primary key in the
        ' schema noted above.
        Dim arr_row() As DataRow = tb_senuor_line.DataTable.Select(String.Format("nazev='{0}'", strItemName.Replace("'", "''")))

        ' An empty return tells every caller to skip the import, so the same folder or workbook
        ' name is only imported once per c_stoka table.
        If arr_row.Count > 0 Then
            'allready exists
            Return String.Empty
        Else
            'insert
            Dim dic_item_values As New Dictionary(Of String, Object)

            dic_item_values.Add("nazev", strItemName)
            dic_item_values.Add("popis", flInfo.Name)

            ' The name is registered before any row is read, so a later failure of the import
            ' still leaves it registered and a second attempt under the same name is skipped.
            Call tb_senuor_line.RowAdd(dic_item_values)

            Return strItemName
        End If
    End Function

    ''' <summary>
    ''' Method returns the table content.
    ''' </summary>
    ''' <param name="strSheetName">Sheet name (without '$' sign).</param>
    ''' <param name="excelDataTable">Data table (reference) where to fill the sheet content.</param>
    ''' <remarks></remarks>
    Private Sub FillDataTable(ByVal dbCon As System.Data.OleDb.OleDbConnection,
                              ByVal strSheetName As String,
                              ByRef excelDataTable As DataTable,
                              Optional ByVal is_manhole_table As Boolean = False)
        Dim cmdCommand As New OleDb.OleDbCommand

        ' The sheet name is put in brackets so names with spaces or other special characters still
        ' form a valid table name.
        cmdCommand.CommandText = "select * from [" & strSheetName & "]"
        cmdCommand.Connection = dbCon

        Dim daDataAdapter As New OleDb.OleDbDataAdapter()
        daDataAdapter.SelectCommand = cmdCommand
        ' Fill appends the sheet rows, the header row included under HDR=NO, to the table the
        ' caller passed in.
        daDataAdapter.Fill(excelDataTable)

        cmdCommand.Dispose() : cmdCommand = Nothing
        daDataAdapter.Dispose() : daDataAdapter = Nothing
    End Sub

    ''' <summary>
    ''' Method reads data and process them. It is designed only
    ''' to the unEd2 Import GIS Form.
    ''' </summary>
    ''' <param name="sheetDataTable">Sheet data table.</param>
    ''' <param name="arrFileLines">File string array as a result.</param>
    Private Sub ReadDataTableIntoStringArray(ByRef sheetDataTable As DataTable, ByRef arrFileLines() As String)
        ' Joins each DataTable row into one semicolon-separated line at the same index, leaving
        ' the caller's extra last entry untouched.
        Dim n As Integer = sheetDataTable.Rows.Count - 1
        Dim m As Integer = sheetDataTable.Columns.Count - 1

        Dim sb As New System.Text.StringBuilder
        For nCtr As Integer = 0 To n
            sb.Clear()
            For mCtr As Integer = 0 To m
                ' DBNull cells add nothing, so they become empty fields between separators.
                If Not sheetDataTable.Rows(nCtr).Item(mCtr).GetType Is GetType(System.DBNull) Then
                    sb.Append(sheetDataTable.Rows(nCtr).Item(mCtr).ToString)
                End If
                ' mCtr never exceeds m, so a separator follows every cell, the last included: a
                ' row of 9 cells gives 9 values and 9 semicolons and splits into 10 fields, the
                ' last one empty.
                If mCtr <= m Then sb.Append(";")
            Next
            arrFileLines(nCtr) = sb.ToString
        Next
        sb.Clear()
        sb = Nothing
    End Sub

#End Region

#Region "LOCALCODE CROSS-SECTION TEXT IMPORT CLASS"

    ''' <summary>
    ''' Method opens cross section survey text files, which can contain 
    ''' very first data for cross section. The text file name is already
    ''' imported river bank name, together with simple x,y and z coordinates,
    ''' no contour slope, no cross section width.
    ''' </summary>
    ''' <param name="strFolderName">Folder where to find text files.</param>
    ''' <returns><c>TRUE</c> if all step were carried out successfully 
    ''' and no error occured; otherwise <c>FALSE</c>.</returns>
    Friend Function OpenZALBETORCrossSectionSurveyTextFiles(ByVal strFolderName As String) As Boolean
        ' Reads every .csv file in the folder as one cross section and returns the result of the
        ' last file read; failures of earlier files are only logged. A missing folder or one
        ' without .csv files returns False.
        Dim bln_result As Boolean = False

        Try
            If My.Computer.FileSystem.DirectoryExists(strFolderName) Then
                Dim arr_fl_info() As String = Directory.GetFiles(strFolderName, "*.csv")
                If arr_fl_info.Length > 0 Then
                    ' Each file is imported on its own, so one failing file does not stop the
                    ' rest.
                    For ctr As Integer = 0 To arr_fl_info.Length - 1
                        bln_result = ReadStringArray_CrossSectionSurvey(GetTextFileContentAsStringArray(My.Computer.FileSystem.CombinePath(strFolderName, arr_fl_info(ctr))))
                        If Not bln_result Then
                            GlobalWriteError("unEdImportStructTXT:OpenZALBETORCrossSectionSurveyTextFiles", Nothing, arr_fl_info(ctr) & ": " & unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_cs_data_import"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:OpenZALBETORCrossSectionSurveyTextFiles", ex)
        End Try

        Return bln_result
    End Function

    ''' <summary>
    ''' Method reads the input parameter string array and
    ''' converted lines into unEd2 structural system object.
    ''' </summary>
    ''' <param name="arrFileLines">Input string array representating text file content.</param>
    ''' <returns><c>TRUE</c> if all step were carried out successfully
    ''' and no error occured; otherwise <c>FALSE</c>.</returns>
    Private Function ReadStringArray_CrossSectionSurvey(ByVal arrFileLines() As String) As Boolean
        ' Imports one cross section: each valid XYZ row becomes a junction point in r_junction,
        ' named after the section and the row's index, and the new points are joined into one
        ' r_cross_section polyline. After the loop the first and last new junctions and the lowest
        ' point between the bank markers get special subtypes, and the river is added to c_river
        ' when needed.
        Dim bln_result As Boolean = False

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_cross_sections"))

            Dim tb_junction As sellaTia.TypeLib.IFeatureTable = unEdService.Table("r_junction")
            Dim tb_cross_section As sellaTia.TypeLib.IFeatureTable = unEdService.Table("r_cross_section")
            Dim tb_river As sellaTia.TypeLib.IFeatureTable = unEdService.Table("c_river")

            If arrFileLines Is Nothing Then Return bln_result
            ' Entry 0 is a header and is not parsed; a file holding only a header returns False.
            If arrFileLines.Length <= 1 Then Return bln_result

            'territory;river;index;method;x;y;z[;code] 

            'VN_D;NGA;26&27;xyz;744202;1200119;2.000
            'VN_D;NGA;26&27;xyz;744068;1200058;2.878
            'VN_D;NGA;26&27;xyz;744078;1200026;2.622
            'VN_D;NGA;26&27;xyz;744089;1199992;2.000

            Dim strDelimeter As String = ""
            If arrFileLines(1).Contains(ControlChars.Tab) Then
                strDelimeter = ControlChars.Tab
            ElseIf arrFileLines(1).Contains(";") Then
                strDelimeter = ";"
            ElseIf arrFileLines(1).Contains(",") Then
                strDelimeter = ","
            End If

            Dim lstFeatures As List(Of unedtl.IFeature) = Nothing
            Dim arrLineData() As String = Nothing
            Dim intPercentage As Integer = 0
            Dim int_value As Integer = 0
            Dim dbl_xyz_coord As Double = 0
            ' Starts far above any expected elevation so the first candidate point replaces it.
            Dim min_z_value As Double = 1000000

            Dim bln_yet_exist As Boolean = False
            ' Flags that record whether a left and a right bank end point, coded LBEP and RBEP in
            ' column 7, have been seen so far; they limit the search for the lowest point.
            Dim bln_bep_lbep As Boolean = False
            Dim bln_bep_rbep As Boolean = False

            Dim str_rivername As String = String.Empty
            Dim str_crosssection As String = String.Empty
            Dim str_junction_id As String = String.Empty
            Dim str_profile_start_junction As String = String.Empty
            Dim str_profile_end_junction As String = String.Empty
            Dim str_bw_junction As String = String.Empty

            ' Collects a copy of every newly added junction point in file order; this list becomes
            ' the cross-section polyline, so existing junctions and failed rows are left out of
            ' it.
            Dim ptList As New List(Of unedtl.unEdPoint)

            bln_result = True
            For ctr As Integer = 1 To arrFileLines.Length - 1

                intPercentage = CInt(100 * ctr / arrFileLines.Length)
                unEdService.ProgressValue(intPercentage)

                ' The delimiter chosen from entry 1 is reused for every row, as in the sewer
                ' readers. Rows with 7 or fewer fields or an empty first field are skipped without
                ' touching the result.
                If arrFileLines(ctr).Length <= 0 Then Continue For

                bln_yet_exist = False

                arrLineData = arrFileLines(ctr).Split({strDelimeter}, StringSplitOptions.None)
                If arrLineData.Length <= 7 Then Continue For

                If arrLineData(0).Trim.Length <= 0 Then Continue For

                ' Only XYZ rows with exactly eight fields are imported; nine-field XYZ rows and DZ
                ' rows fall through the empty branches below, produce no junction and so clear the
                ' result.
                Dim lstPoints As New List(Of unedtl.unEdPoint)
                Dim pt As New unedtl.unEdPoint

                'convert x,y and z coordinates (always m.a.s.l.)
                If arrLineData(3).Trim.ToUpper.Equals("XYZ") AndAlso arrLineData.Length = 8 Then
                    'x = 4
                    'y = 5
                    'z = 6
                    If Double.TryParse(StringToNumber(arrLineData(4)), dbl_xyz_coord) Then
                        pt.X = dbl_xyz_coord
                        If Double.TryParse(StringToNumber(arrLineData(5)), dbl_xyz_coord) Then
                            pt.Y = dbl_xyz_coord
                            If Double.TryParse(StringToNumber(arrLineData(6)), dbl_xyz_coord) Then
                                pt.Z = dbl_xyz_coord

                                ' The index must parse as an integer after StringToNumber;
                                ' together with the section name it forms the junction ID.
                                If Integer.TryParse(StringToNumber(arrLineData(2)), int_value) Then
                                    ' River and section names come from the first imported row
                                    ' only; later rows keep adding junctions to that section even
                                    ' when their first two fields differ.
                                    If str_rivername.Length < 1 Then
                                        str_rivername = arrLineData(0).Trim
                                        str_crosssection = arrLineData(1).Trim
                                    End If

                                    ' Junction IDs combine section and index, e.g. section NGA and
                                    ' index 5 give NGA_5; an existing junction with that ID counts
                                    ' as imported but is neither changed nor added to the
                                    ' polyline.
                                    str_junction_id = String.Format("{0}_{1}", str_crosssection, int_value)
                                    lstFeatures = tb_junction.SelectFeatures(String.Format("unedid='{0}'", str_junction_id.Replace("'", "''")))
                                    If Not lstFeatures Is Nothing Then
                                        If lstFeatures.Count = 1 Then
                                            bln_yet_exist = True
                                        End If
                                    End If

                                    'add new feature
                                    If Not bln_yet_exist Then
                                        lstPoints.Add(pt)
                                        Dim graphic As unedtl.IGraphicObject = objFactory.GetNewGraphicObject(unedtl.enumGraphicObjectType.POINT, lstPoints)
                                        Dim graphicStyle As unedtl.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(unedtl.enumGraphicObjectType.POINT)
                                        Dim feat As unedtl.IFeature = objFactory.GetNewFeature(graphic, ctr, str_junction_id)
                                        feat.Style = graphicStyle
                                        tb_junction.FeatureAdd(feat)

                                        If Not feat Is Nothing Then
                                            Dim row_junc As DataRow = feat.DataRow
                                            ' Column 7 marks bank end points: LBEP gives subtype
                                            ' 3, RBEP gives 4, and any other or empty code gives
                                            ' -1. These values may be replaced after the loop.
                                            If arrLineData(7).Trim.Length > 0 Then
                                                Select Case arrLineData(7).Trim.ToUpper
                                                    Case "LBEP"
                                                        feat.SubType = 3
                                                        bln_bep_lbep = True
                                                    Case "RBEP"
                                                        feat.SubType = 4
                                                        bln_bep_rbep = True
                                                    Case Else
                                                        feat.SubType = -1
                                                End Select
                                            Else
                                                feat.SubType = -1
                                            End If

                                            row_junc("c_r_river") = str_rivername
                                            row_junc("c_r_cross_section") = str_crosssection
                                            row_junc("DATUM") = Date.Now

                                            ' A separate point object is stored, so the polyline
                                            ' vertex is not the same object as the junction's
                                            ' vertex.
                                            ptList.Add(New unedtl.unEdPoint(pt.X, pt.Y, pt.Z))

                                            ' The first new junction is kept as the section start
                                            ' and every new junction overwrites the end, so after
                                            ' the loop they are the first and last junctions
                                            ' added.
                                            If str_profile_start_junction.Length < 1 Then str_profile_start_junction = str_junction_id
                                            str_profile_end_junction = str_junction_id

                                            ' The lowest point is searched from the LBEP row
                                            ' onward; once RBEP has appeared only rows coded RBEP
                                            ' still count. Example: LBEP 3.1, then 1.4, 0.9, RBEP
                                            ' 3.0, then 0.5 gives 0.9, since the 0.5 row comes
                                            ' after the right bank.
                                            If bln_bep_lbep Then
                                                If Not bln_bep_rbep OrElse feat.SubType = 4 Then
                                                    If pt.Z < min_z_value Then
                                                        min_z_value = pt.Z
                                                        str_bw_junction = str_junction_id
                                                    End If
                                                End If
                                            End If

                                            bln_yet_exist = True
                                        Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot add '{0}_{1}' junction for unknown reason", str_crosssection, int_value))
                                        End If
                                    End If
                                Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot convert '{0}' to index", arrLineData(2)))
                                End If
                            Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot convert '{0}' to elevation", arrLineData(6)))
                            End If
                        Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot convert '{0}' to y-coord", arrLineData(5)))
                        End If
                    Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot convert '{0}' to x-coord", arrLineData(4)))
                    End If
                ElseIf arrLineData(3).Trim.ToUpper.Equals("XYZ") AndAlso arrLineData.Length = 9 Then
                ElseIf arrLineData(3).Trim.ToUpper.Equals("DZ") AndAlso arrLineData.Length = 9 Then
                    'dz = 4
                End If

                ' Rows that reached the format test but produced no junction clear the result.
                If Not bln_yet_exist Then
                    If bln_result Then : bln_result = False
                    End If
                End If
            Next

            'first profile junction
            lstFeatures = tb_junction.SelectFeatures(String.Format("unedid='{0}'", str_profile_start_junction.Replace("'", "''")))
            ' Subtype 101 marks the section start and 102 its end; they replace the bank codes, so
            ' a start row coded LBEP ends up as 101.
            If Not lstFeatures Is Nothing Then
                If lstFeatures.Count = 1 Then
                    lstFeatures(0).SubType = 101
                End If
            End If

            lstFeatures = tb_junction.SelectFeatures(String.Format("unedid='{0}'", str_profile_end_junction.Replace("'", "''")))
            If Not lstFeatures Is Nothing Then
                If lstFeatures.Count = 1 Then
                    lstFeatures(0).SubType = 102
                End If
            End If

            'minimum elevation junction
            If str_bw_junction.Length > 0 Then
                ' The lowest point is set last, to subtype 2, so it wins over 101 or 102 when it
                ' is also the first or last junction.
                lstFeatures = tb_junction.SelectFeatures(String.Format("unedid='{0}'", str_bw_junction.Replace("'", "''")))
                If Not lstFeatures Is Nothing Then
                    If lstFeatures.Count = 1 Then
                        lstFeatures(0).SubType = 2
                    End If
                End If
            End If

            'cross section polyline from 1st BEP to 2nd BEP
            If str_rivername.Length > 0 AndAlso str_crosssection.Length > 0 AndAlso ptList.Count > 1 Then
                ' The polyline is only created with at least two new points, and only when no
                ' single feature carrying the section name exists yet.
                lstFeatures = tb_cross_section.SelectFeatures(String.Format("unedid='{0}'", str_crosssection.Replace("'", "''")))
                If lstFeatures Is Nothing OrElse lstFeatures.Count <> 1 Then
                    Dim graphic As unedtl.IGraphicObject = objFactory.GetNewGraphicObject(unedtl.enumGraphicObjectType.UsekObjekt, ptList)
                    Dim graphicStyle As unedtl.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(unedtl.enumGraphicObjectType.UsekObjekt)
                    Dim feat As unedtl.IFeature = objFactory.GetNewFeature(graphic, 0, str_crosssection)
                    feat.Style = graphicStyle
                    tb_cross_section.FeatureAdd(feat)

                    If Not feat Is Nothing Then
                        Dim row_crosssection As DataRow = feat.DataRow
                        ' The ends of the section are connected to the first and last new junction
                        ' by their IDs, the same way pipes connect to manholes.
                        feat.SubType = 1

                        row_crosssection("c_r_river") = str_rivername
                        feat.FromConnection = objFactory.GetNewFeatureConnection("r_junction", str_profile_start_junction)
                        feat.ToConnection = objFactory.GetNewFeatureConnection("r_junction", str_profile_end_junction)
                        row_crosssection("DATUM") = Date.Now
                    Else : GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", Nothing, String.Format("cannot add '{0}' cross-section for unknown reason", str_crosssection))
                    End If
                End If

                ' The river is added to c_river, with its name as the description, unless exactly
                ' one row already carries that name.
                Dim arr_data() As DataRow = tb_river.DataTable.Select(String.Format("name='{0}'", str_rivername.Replace("'", "''")))
                If arr_data Is Nothing OrElse arr_data.Length <> 1 Then
                    Dim dicValues As New Dictionary(Of String, Object)
                    dicValues.Add("name", str_rivername)
                    dicValues.Add("description", str_rivername)

                    tb_river.RowAdd(dicValues)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportStructTXT:ReadStringArray_CrossSectionSurvey", ex)
        End Try

        ' True only when every row that reached the format test produced or found a junction and
        ' no exception was raised.
        Return bln_result
    End Function

#End Region

End Module
