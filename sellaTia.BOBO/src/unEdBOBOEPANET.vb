Friend Module unEdBoboEpanet


#Region "EPANET TXT doutput"

    ''' <summary>
    ''' This is set on every binary load by CheckMagicNumber. It must be set before
    ''' ReadPrologSection_02 and the byte checks, because both read it.
    ''' </summary>
    Private IsEpanetResultFile As Boolean = True ' True = EPANET; False == EPANET-MSX


    ''' <summary>
    ''' Open the EPANET report file (.RPT)
    ''' </summary>
    ''' <param name="strFileName">strFileName - name of file</param>
    ''' <remarks></remarks>
    Friend Sub OpenEpanetReportFile(strFileName As String)
        Dim data_report_node As Dictionary(Of String, List(Of Double)) = Nothing
        Dim data_report_pipe As Dictionary(Of String, List(Of Double)) = Nothing

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_creating_table_attributes"))
            unEdService.StartProgress()
            unEdService.GlobalStopRedrawing = True
            ' The fields are reset to 0 before the report is read. Features missing from the
            ' report therefore show 0 rather than older values.
            If MakeSureReportFieldsExists() Then
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_report_file"))

                data_report_node = New Dictionary(Of String, List(Of Double))
                data_report_pipe = New Dictionary(Of String, List(Of Double))


                Dim arrTextFile() As String = GetTextFileContentAsStringArray(strFileName)
                ' A file that failed to load comes back as a single empty string. The Length > 1
                ' check skips parsing but still writes the zeroed fields.
                If arrTextFile IsNot Nothing AndAlso arrTextFile.Length > 1 Then
                    ' get the correct table data from report file
                    For i = 0 To arrTextFile.Length - 1
                        ' Assigning the returned index to the loop counter skips the rest of the
                        ' section. Next then moves past the blank line that ended it.
                        If arrTextFile(i).Contains("Energy Usage:") Then
                            i = ReadReportSection_Pump(arrTextFile, i)
                        ElseIf arrTextFile(i).Contains("Node Results:") Then
                            ' Each header line, such as every timed "Node Results" table, starts a
                            ' new section read into the same dictionary.
                            i = ReadReportSection_Node(arrTextFile, i, data_report_node)
                        ElseIf arrTextFile(i).Contains("Link Results:") Then
                            i = ReadReportSection_Link(arrTextFile, i, data_report_pipe)
                        End If
                    Next
                End If

                ' set report data values into features
                SetValuesOfReportToFeatures(data_report_node, data_report_pipe)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:OpenEpanetReportFile", ex, "")
        Finally
            ' This runs on both success and failure. Dictionaries that were never created are
            ' still Nothing and are skipped.
            ClearDataReportMemory(data_report_node, data_report_pipe)
            unEdService.GlobalStopRedrawing = False
            unEdService.EndProgress()
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_report_file_loaded"))
        End Try
    End Sub

    ''' <summary>
    ''' Read report section of pumps
    ''' </summary>
    ''' <param name="arrFileLines">array of text lines</param>
    ''' <param name="position">current position in text array</param>
    ''' <returns>new position in text array</returns>
    ''' <remarks></remarks>
    Private Function ReadReportSection_Pump(arrFileLines() As String, position As Integer) As Integer
        Try
            position += 1

            ' NO NEED OF DATA IN PUMP SECTION !!!
            ' = > SKIP SECTION


            ' read the section line by line
            Dim iUbound As Integer = arrFileLines.Length - 1
            Dim i_percent_step As Integer = 0

            For i = position To iUbound
                ' progress value
                If CInt(100 * i / (iUbound + 1)) <> i_percent_step Then
                    i_percent_step = CInt(100 * i / (iUbound + 1))
                    unEdService.ProgressValue(i_percent_step)
                End If

                ' end of section
                If arrFileLines(i).Trim.Length = 0 Then
                    position = i
                    Exit For
                End If
            Next


        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:ReadReportSection_Pump", ex, "")
        End Try

        Return position
    End Function

    ''' <summary>
    ''' Read report section of nodes
    ''' </summary>
    ''' <param name="arrFileLines">array of text lines</param>
    ''' <param name="position">current position in text array</param>
    ''' <param name="data_report_node">dictionary for data of node section</param>
    ''' <returns>new position in text array</returns>
    ''' <remarks></remarks>
    Private Function ReadReportSection_Node(arrFileLines() As String, position As Integer, ByRef data_report_node As Dictionary(Of String, List(Of Double))) As Integer
        Try
            position += 1

            ' progress value
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSeparator() As String = {" "}
            Dim iUbound As Integer = arrFileLines.Length - 1
            Dim iSection As Integer = 0 ' len section which indicates the correct table of data of nodes
            Dim i_percent_step As Integer = 0

            ' read the section line by line
            For i_file_line = position To iUbound
                ' progress value
                If CInt(100 * i_file_line / (iUbound + 1)) <> i_percent_step Then
                    i_percent_step = CInt(100 * i_file_line / (iUbound + 1))
                    unEdService.ProgressValue(i_percent_step)
                End If

                ' trim the line 
                strLine = arrFileLines(i_file_line).Trim

                ' end of section
                If strLine.Length = 0 Then
                    ' A blank line ends the section. If none follows, position stays at the header
                    ' index + 1 and the caller rescans the section lines, none of which match a
                    ' header.
                    position = i_file_line
                    Exit For
                End If

                ' read the line of the section
                ' the section contains 3 lines of neeaded data
                If strLine.Contains("-------") Then
                    ' Data rows start after the second dashed line. The lines before it are table
                    ' headers.
                    iSection += 1
                ElseIf iSection = 2 Then
                    arrLine = strLine.Split(arrSeparator, System.StringSplitOptions.RemoveEmptyEntries)
                    ' A row needs an ID plus three numbers: demand, head and pressure. Shorter
                    ' lines are ignored.
                    If arrLine.Count > 3 Then
                        Dim data_value As List(Of Double) = New List(Of Double)
                        data_value.Add(CDbl(StringToNumber(arrLine(1))))
                        data_value.Add(CDbl(StringToNumber(arrLine(2))))
                        data_value.Add(CDbl(StringToNumber(arrLine(3))))
                        If arrLine.Count > 4 Then
                            arrLine(4) = StringToNumber(arrLine(4))
                            ' A fifth token is stored only if it is numeric. Each list therefore
                            ' holds 3 or 4 values, and SetValuesOfReportToFeatures checks Count >
                            ' 3 before writing rpt_wq.
                            If IsNumeric(arrLine(4)) Then
                                data_value.Add(CDbl(arrLine(4)))
                            End If
                        End If

                        ' Dictionary.Add throws on an ID already present, for example when a later
                        ' time table repeats the IDs. The Catch then ends this section read and
                        ' returns the header index + 1. Values stored before the duplicate stay,
                        ' and the caller resumes scanning from there.
                        data_report_node.Add(arrLine(0), data_value)
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:ReadReportSection_Node", ex, "")
        End Try

        Return position
    End Function

    ''' <summary>
    ''' Read report section of links
    ''' </summary>
    ''' <param name="arrFileLines">array of text lines</param>
    ''' <param name="position">current position in text array</param>
    ''' <returns>new position in text array</returns>
    ''' <remarks></remarks>
    Private Function ReadReportSection_Link(arrFileLines() As String, position As Integer, ByRef data_report_pipe As Dictionary(Of String, List(Of Double))) As Integer
        Try
            position += 1

            ' progress value
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSeparator() As String = {" "}
            Dim iUbound As Integer = arrFileLines.Length - 1
            Dim iSection As Integer = 0 ' len section which indicates the correct table of data of nodes
            Dim i_percent_step As Integer = 0

            ' read the section line by line
            For i_file_line = position To iUbound
                ' progress value
                If CInt(100 * i_file_line / (iUbound + 1)) <> i_percent_step Then
                    i_percent_step = CInt(100 * i_file_line / (iUbound + 1))
                    unEdService.ProgressValue(i_percent_step)
                End If

                ' trim the line 
                strLine = arrFileLines(i_file_line).Trim

                ' end of section
                If strLine.Length = 0 Then
                    position = i_file_line
                    Exit For
                End If

                ' read the line of the section
                ' the section contains 3 lines of neeaded data
                If strLine.Contains("-------") Then
                    iSection += 1
                ElseIf iSection = 2 Then
                    arrLine = strLine.Split(arrSeparator, System.StringSplitOptions.RemoveEmptyEntries)
                    If arrLine.Count > 3 Then
                        Dim data_value As List(Of Double) = New List(Of Double)
                        data_value.Add(CDbl(StringToNumber(arrLine(1))))
                        data_value.Add(CDbl(StringToNumber(arrLine(2))))
                        data_value.Add(CDbl(StringToNumber(arrLine(3))))

                        data_report_pipe.Add(arrLine(0), data_value)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:ReadReportSection_Link", ex, "")
        End Try

        Return position
    End Function

    ''' <summary>
    ''' Checks if the necessary fields exists in tables and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureReportFieldsExists() As Boolean
        Try
            ' AndAlso stops at the first failure, so v_potrubi is not prepared when v_uzel fails.
            If MakeSureReportFieldsExists_uzel() AndAlso MakeSureReportFieldsExists_potrubi() Then Return True
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:MakeSureReportFieldsExists", ex, "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Checks if the necessary fields for report result of nodes exists in table v_uzel and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureReportFieldsExists_uzel() As Boolean
        Dim boolOK As Boolean = False
        Try
            Dim dt As DataTable = unEdService.Table("v_uzel").DataTable

            ' check if necessary fields exists
            ' if fields does not exists - create them

            ' field "rpt_potreba" = demand of node
            If Not dt.Columns.Contains("rpt_potreba") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_potreba", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_demand"), 0))
            ' field "rpt_vyska" = grade line 
            If Not dt.Columns.Contains("rpt_vyska") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_vyska", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_grade_line"), 0))
            ' field "rpt_tlak" = pressure head
            If Not dt.Columns.Contains("rpt_tlak") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_tlak", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_pressure_head"), 0))
            ' field "rpt_wq" = water quality
            If Not dt.Columns.Contains("rpt_wq") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_wq", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_water_quality"), 0))

            ' set all values of fields for all features to 0
            Dim ub As Integer = dt.Rows.Count - 1
            Dim i_percent_step As Integer = 0
            For i = 0 To ub
                ' step progress
                If CInt(100 * i / (ub + 1)) <> i_percent_step Then
                    i_percent_step = CInt(100 * i / (ub + 1))
                    unEdService.ProgressValue(i_percent_step)
                End If

                ' set values of fields 
                Dim r As DataRow = dt.Rows(i)
                ' Every row is reset, including disabled ones. Only enabled features found in the
                ' report receive values later.
                r.Item("rpt_potreba") = 0
                r.Item("rpt_vyska") = 0
                r.Item("rpt_tlak") = 0
                r.Item("rpt_wq") = 0
            Next

            boolOK = True
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:MakeSureReportFieldsExists_uzel", ex, "")
        End Try

        Return boolOK
    End Function

    ''' <summary>
    ''' Checks if the necessary fields for report result of links exists in table v_potrubi and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureReportFieldsExists_potrubi() As Boolean
        Dim boolOK As Boolean = False
        Try
            Dim dt As DataTable = unEdService.Table("v_potrubi").DataTable

            ' check if necessary fields exists
            ' if fields does not exists - create them

            ' field "rpt_prutok" = flow of link
            If Not dt.Columns.Contains("rpt_prutok") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_prutok", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_flow"), 0))
            ' field "rpt_rychlost" = velosity of link
            If Not dt.Columns.Contains("rpt_rychlost") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_rychlost", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_velocity"), 0))
            ' field "rpt_ztrata" = pressure loss
            If Not dt.Columns.Contains("rpt_ztrata") Then dt.Columns.Add(GetNewColumn(Of Double)("rpt_ztrata", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_report_pressure_loss"), 0))

            ' set all values of fields for all features to 0
            Dim ub As Integer = dt.Rows.Count - 1
            Dim i_percent_step As Integer = 0
            For i = 0 To ub
                ' step progress
                If CInt(100 * i / (ub + 1)) <> i_percent_step Then
                    i_percent_step = CInt(100 * i / (ub + 1))
                    unEdService.ProgressValue(i_percent_step)
                End If

                ' set values of fields 
                Dim r As DataRow = dt.Rows(i)
                r.Item("rpt_prutok") = 0
                r.Item("rpt_rychlost") = 0
                r.Item("rpt_ztrata") = 0
            Next

            boolOK = True
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:MakeSureReportFieldsExists_potrubi", ex, "")
        End Try

        Return boolOK
    End Function

    ''' <summary>
    ''' Get array of lines of text file
    ''' </summary>
    ''' <param name="strFile">strFile - name of file</param>
    ''' <returns>array of lines</returns>
    ''' <remarks></remarks>
    Private Function GetTextFileContentAsStringArray(strFile As String) As String()
        Try
            ' Encoding.Default is the system ANSI code page. Detection by byte order mark
            ' overrides it when the file starts with one.
            Dim myEncoding As Text.Encoding = Text.Encoding.Default
            Dim sr As IO.StreamReader = New IO.StreamReader(strFile, myEncoding, True)

            Dim content As String = sr.ReadToEnd()
            ' Lines are split on Environment.NewLine, which is CRLF on Windows. A file using bare
            ' LF comes back as a single element.
            Dim arrContent() As String = System.Text.RegularExpressions.Regex.Split(content, Environment.NewLine)

            sr.Close()
            sr.Dispose()

            Return arrContent
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:GetTextFileContentAsStringArray", ex, "")
        End Try

        ' The single empty line is what the caller's Length > 1 check rejects.
        Return New String() {""}
    End Function

    ''' <summary>
    ''' Set values of tables from memories values in dictionaries of data section tables
    ''' </summary>
    ''' <param name="data_report_node">dictionary of data of nodes</param>
    ''' <param name="data_report_pipe">dictionary of data of links</param>
    ''' <remarks></remarks>
    Private Sub SetValuesOfReportToFeatures(ByRef data_report_node As Dictionary(Of String, List(Of Double)), ByRef data_report_pipe As Dictionary(Of String, List(Of Double)))
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_writing_report_data_into_attributes"))

            '' WORK WITH FEATURES
            ' = take features from table v_uzel, set values
            Dim arrFeatures As List(Of TypeLib.IFeature) = unEdService.Table("v_uzel").SelectFeatures("ENABLED=True")
            If arrFeatures.Count > 0 Then
                For i = 0 To arrFeatures.Count - 1
                    ' Features are matched by unEdID against the first token of the report row.
                    ' Demand is rounded to 5 decimals, head and pressure to 3.
                    If data_report_node.ContainsKey(arrFeatures(i).sellaTiaID) Then
                        arrFeatures(i).DataRow("rpt_potreba") = Math.Round(data_report_node(arrFeatures(i).sellaTiaID).Item(0), 5)
                        arrFeatures(i).DataRow("rpt_vyska") = Math.Round(data_report_node(arrFeatures(i).sellaTiaID).Item(1), 3)
                        arrFeatures(i).DataRow("rpt_tlak") = Math.Round(data_report_node(arrFeatures(i).sellaTiaID).Item(2), 3)
                        ' rpt_wq is written only for rows that carried a numeric quality column.
                        ' Otherwise it stays at the reset value 0.
                        If data_report_node(arrFeatures(i).sellaTiaID).Count > 3 Then arrFeatures(i).DataRow("rpt_wq") = Math.Round(data_report_node(arrFeatures(i).sellaTiaID).Item(3), 3)
                    End If
                Next
            End If


            '' TAKE FEATURES FROM V_POTRUBI
            arrFeatures = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True")
            If arrFeatures.Count > 0 Then
                For i = 0 To arrFeatures.Count - 1
                    If data_report_pipe.ContainsKey(arrFeatures(i).sellaTiaID) Then
                        ' Flow is rounded to 3 decimals, velocity and loss to 5.
                        arrFeatures(i).DataRow("rpt_prutok") = Math.Round(data_report_pipe(arrFeatures(i).sellaTiaID).Item(0), 3)
                        arrFeatures(i).DataRow("rpt_rychlost") = Math.Round(data_report_pipe(arrFeatures(i).sellaTiaID).Item(1), 5)
                        arrFeatures(i).DataRow("rpt_ztrata") = Math.Round(data_report_pipe(arrFeatures(i).sellaTiaID).Item(2), 5)
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:SetValuesOfReportToFeatures", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Clear the memory content of variables of report data
    ''' </summary>
    ''' <param name="data_report_node">dictionary of data of nodes</param>
    ''' <param name="data_report_pipe">dictionary of data of links</param>
    ''' <remarks></remarks>
    Private Sub ClearDataReportMemory(ByRef data_report_node As Dictionary(Of String, List(Of Double)), ByRef data_report_pipe As Dictionary(Of String, List(Of Double)))
        ' The parameters are ByRef, so setting them to Nothing also clears the caller's variables.
        ' Empty dictionaries are left as they are.
        If data_report_node IsNot Nothing AndAlso data_report_node.Count > 0 Then
            For Each kvpNode As KeyValuePair(Of String, List(Of Double)) In data_report_node
                kvpNode.Value.Clear()
            Next
            data_report_node = Nothing
        End If

        If data_report_pipe IsNot Nothing AndAlso data_report_pipe.Count > 0 Then
            For Each kvp In data_report_pipe
                kvp.Value.Clear()
            Next
            data_report_pipe = Nothing
        End If


    End Sub


#End Region

#Region "EPANET bin output"


    ''' <summary>
    ''' Open the EPANET binary output file
    ''' </summary>
    ''' <param name="strFileName">name of file</param>
    ''' <remarks></remarks>
    Friend Sub OpenEpanetBinaryOutputFile(strFileName As String, Optional boolEvaluation As Boolean = True)
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_binary_result_file"))
            unEdService.ProgressValue(0)


            ' GET CONTENT OF SELECTED BIN FILE
            Dim byte_arr() As Byte = System.IO.File.ReadAllBytes(strFileName)
            ' The whole file is held in memory. All offsets below are indexes into this array.
            If byte_arr.Length > 0 Then
                ' set position of byte to 0
                Dim pos As Integer = 0
                Dim noOfSteps As Integer = 0
                Dim noOfMaxSteps As Integer = 0

                ' CHECK MAGIC NUMBER
                IsEpanetResultFile = CheckMagicNumber(pos, byte_arr)

                ' GET NUMBER OF STEPS IN TS OF RESULT
                pos = 0
                ' The epilog is read first only to learn how many periods the file really holds.
                ' pos is reset afterwards because the epilog read moves it to the end of the file.
                ReadEpilogSection(pos, byte_arr, noOfMaxSteps, False)



                ' READ PROLOG SECTION:
                ' 1. part
                pos = 0
                Dim NoOfNodes As Integer = 0
                Dim NoOfTanks As Integer = 0
                Dim NoOfLinks As Integer = 0
                Dim NoOfPumps As Integer = 0
                Dim NoOfValves As Integer = 0
                Dim UnitsOfFlow As Integer = 0
                Dim UnitsOfPressure As Integer = 0
                Dim TimeStart As Integer = 0
                Dim TimeStep As Integer = 0
                Dim TimeDuration As Integer = 0

                ReadPrologSection_01(pos, byte_arr, NoOfNodes, NoOfTanks, NoOfLinks, NoOfPumps, NoOfValves, UnitsOfFlow, UnitsOfPressure, TimeStart, TimeStep, TimeDuration)

                ' 2. part
                unEdService.ProgressValue(5)

                ' Dim with an upper bound of -1 gives an empty array. A file with zero tanks,
                ' nodes or links therefore yields empty arrays, and the read loops skip them.
                Dim NamesOfNodes(NoOfNodes - 1) As String
                Dim NamesOfLinks(NoOfLinks - 1) As String
                Dim CodesOfLinks(NoOfLinks - 1) As Integer
                Dim IndexOfTanks(NoOfTanks - 1) As Integer

                ReadPrologSection_02(pos, byte_arr, NamesOfNodes, NamesOfLinks, CodesOfLinks, IndexOfTanks)


                ' =======================================================
                ' KONTROLA CISLA BAJTU
                ' =======================================================
                Dim ibajt As Integer = 884 + 36 * NoOfNodes + 52 * NoOfLinks + 8 * NoOfTanks
                ' The expected offset after the prolog comes from the reads above. Part 1 reads 15
                ' Int32 values, which is 60 bytes. Part 2 reads a 240-byte title, two 260-byte
                ' file names and two name fields of cISCHAR bytes. With cISCHAR = 32 that is 60 +
                ' 240 + 520 + 64 = 884. Each node then adds its name plus one skipped Int32 (32 +
                ' 4 = 36). Each link adds its name, 8 skipped bytes, its code and 8 more skipped
                ' bytes (32 + 8 + 4 + 8 = 52). Each tank adds its index plus 4 skipped bytes (8).
                ' With cISCHAR = 41 the same sums give 902, 45 and 61. Any change to the field
                ' widths or skips in ReadPrologSection_02 must be mirrored in both formulas.
                If IsEpanetResultFile = False Then ibajt = 902 + 45 * NoOfNodes + 61 * NoOfLinks + 8 * NoOfTanks
                ' A mismatch means the counts read from the prolog do not fit the layout. The load
                ' stops here, before TSDataResult or any feature table is touched.
                If ibajt <> pos Then Exit Sub


                ' =======================================================
                ' ENERGY USE SECTION
                ' =======================================================
                unEdService.ProgressValue(10)

                Dim NoOfPumpsEnergy As Integer = NoOfPumps
                If NoOfPumpsEnergy > 0 Then
                    For i = 0 To NoOfPumpsEnergy - 1
                        ReadEnergyUseSection(pos, byte_arr)
                    Next
                End If

                ' one value (garbage) at the end of section, also without pumps
                GetSingleFromByteArray(pos, byte_arr)

                ' =======================================================
                ' KONTROLA CISLA BAJTU
                ' =======================================================

                ibajt = ibajt + (28 * NoOfPumpsEnergy + 4)
                ' Each pump record is one Int32 and six Singles (28 bytes). The section then ends
                ' with a 4-byte trailing value. For example, 3 pumps add 3 * 28 + 4 = 88 bytes.
                If ibajt <> pos Then Exit Sub


                ' =======================================================
                ' EXTENDED PREDICTION PERIOD
                ' =======================================================

                ' MAXIMUM POSITION OF RESULT SET
                unEdService.ProgressValue(15)
                ' Integer division of duration by step gives the last period index, and the loop
                ' below reads that index inclusively. For example, 86400 / 3600 = 24 means 25
                ' periods are read. If this reaches the count from the epilog, it is clamped to
                ' noOfMaxSteps - 1 so the reads stay inside the stored periods.
                Dim iChangeOfResultSetPosition As Integer = CInt(TimeDuration / TimeStep)
                If iChangeOfResultSetPosition >= noOfMaxSteps Then iChangeOfResultSetPosition = noOfMaxSteps - 1
                ' PREPARE WHOLE STRCTURE OF TS IN TSDATATRESULT
                ' = create list of timestamps of TS
                ' = add names of nodes and links to TSDataResults
                ' 1. part - prepare timeline with timesteps
                If TSTimeResult Is Nothing Then TSTimeResult = New List(Of Double)
                TSTimeResult.Clear()

                Dim dateToday As Date = Date.Today
                ' No date is read from the file. The time axis starts from today's date, with the
                ' start time of day and step taken from the prolog, one time per period read below.
                TSTimeResult = sellaTiaBOBOTimeSeries.GetListOfTimeDate(dateToday.ToOADate, TimeStart, TimeStep, iChangeOfResultSetPosition + 1)

                ' 2. part - prepare array of results
                If TSDataResult Is Nothing Then TSDataResult = New Dictionary(Of structTSLocation, clsResultTSData)
                ' Clearing here means each load replaces the series of the previous one. This
                ' happens only after both byte checks above have passed.
                TSDataResult.Clear()

                PrepareTSDataResultOfNodesAndLinks(NamesOfNodes, NamesOfLinks)

                ' =======================================================
                ' READ RESULT SET OF TS
                ' =======================================================
                unEdService.ProgressValue(0)
                Dim i_procento As Integer = 0

                ' The loop runs from 0 to iChangeOfResultSetPosition inclusive, which is one
                ' period more than the index. The byte check below counts the same number.
                For i = 0 To iChangeOfResultSetPosition
                    ' PROGRESS VALUE
                    If CInt(100 * i / (iChangeOfResultSetPosition + 1)) <> i_procento Then
                        i_procento = CInt(100 * i / (iChangeOfResultSetPosition + 1))
                        unEdService.ProgressValue(i_procento)
                    End If

                    ReadExtendedPeriodSection(pos, byte_arr, NamesOfNodes, NamesOfLinks)
                Next

                ' control number of byte
                ibajt = ibajt + ((4 * NoOfNodes * 4 + 8 * NoOfLinks * 4) * (iChangeOfResultSetPosition + 1))
                ' Every period holds 4 Singles per node and 8 four-byte values per link: four are
                ' read and four are skipped by the 16-byte step. Example: 10 nodes, 12 links and
                ' 25 periods give (160 + 384) * 25 = 13600 bytes. Exiting here leaves the series
                ' already stored in TSDataResult, but no feature fields are written.
                If ibajt <> pos Then Exit Sub

                ' =======================================================
                ' READ EPILOG SECTION OF RESULT SET
                ' =======================================================
                unEdService.ProgressValue(50)
                ' NoOfSteps is ByRef, so this call overwrites iChangeOfResultSetPosition with the
                ' step count stored in the epilog. Nothing below reads that variable again.
                ReadEpilogSection(pos, byte_arr, iChangeOfResultSetPosition)


                ' =======================================================
                ' EVALUATION OF TS AND STORE SIM DATA INTO FEATURES
                ' =======================================================
                If boolEvaluation Then
                    ' With boolEvaluation False, the series are only loaded into TSDataResult and
                    ' no feature fields are changed.
                    unEdService.GlobalStopRedrawing = True
                    unEdService.StatusValue("Probíhá vyhodnocení ... ")

                    ' The fields are reset to 0 first. Features missing from the results, or
                    ' disabled ones, therefore end up with 0 and do not keep values from a
                    ' previous load.
                    If MakeSureSimulationFieldsExists() Then
                        EvaluateAndSetDataOfNodes(NamesOfNodes.ToList)
                        unEdService.ProgressValue(75)
                        EvaluateAndSetDataOfLinks(NamesOfLinks.ToList)
                        unEdService.ProgressValue(90)
                    End If

                    unEdService.GlobalStopRedrawing = False
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:OpenEpanetBinaryOutputFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Check of "Magic Number" value of epanet binary output file
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <returns>True - if checknumber equals 516114521</returns>
    ''' <remarks></remarks>
    Private Function CheckMagicNumber(ByRef position As Integer, ByRef byte_array() As Byte) As Boolean
        ' The first Int32 decides which layout is used for the whole file. Any value other than
        ' 516114521 is parsed with the EPANET-MSX field widths and byte formulas.
        Dim intMagicNumber As Integer = GetIntegerFromByteArray(position, byte_array)
        ' if the constant magic number equals number 516114521 -> the bin file is correctly opened the method returns TRUE

        If intMagicNumber = 516114521 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' READ PROLOG SECTION of the file - PART 01 - read LABELS data
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <param name="NoOfNodes"></param>
    ''' <param name="NoOfTanks"></param>
    ''' <param name="NoOfLinks"></param>
    ''' <param name="NoOfPumps"></param>
    ''' <param name="NoOfValves"></param>
    ''' <param name="UnitsOfFlow"></param>
    ''' <param name="UnitsOfPressure"></param>
    ''' <param name="TimeStart"></param>
    ''' <param name="TimeStep"></param>
    ''' <param name="TimeDuration"></param>
    ''' <remarks></remarks>
    Private Sub ReadPrologSection_01(ByRef position As Integer, ByRef byte_array() As Byte, ByRef NoOfNodes As Integer, ByRef NoOfTanks As Integer, ByRef NoOfLinks As Integer, ByRef NoOfPumps As Integer, ByRef NoOfValves As Integer, ByRef UnitsOfFlow As Integer, ByRef UnitsOfPressure As Integer, ByRef TimeStart As Integer, ByRef TimeStep As Integer, ByRef TimeDuration As Integer)
        ' get number of records in block
        Dim intNumberOfRecordsInBlock As Integer = GetIntegerFromByteArray(position, byte_array)

        ' get flag of block
        Dim intFlagOfBlock As Integer = GetIntegerFromByteArray(position, byte_array)

        ' get number of nodes
        NoOfNodes = GetIntegerFromByteArray(position, byte_array)
        ' get number of tanks
        NoOfTanks = GetIntegerFromByteArray(position, byte_array)
        ' get number of links 
        NoOfLinks = GetIntegerFromByteArray(position, byte_array)
        ' get number of pumps
        NoOfPumps = GetIntegerFromByteArray(position, byte_array)
        ' get number of valves
        NoOfValves = GetIntegerFromByteArray(position, byte_array)


        ' get water quality options
        Dim WD As Integer = GetIntegerFromByteArray(position, byte_array)
        ' get water quality index of parameter
        Dim IP As Integer = GetIntegerFromByteArray(position, byte_array)


        ' get code of units of flaw 
        ' 0 = CFS
        ' 1 = GPM
        ' 2 = M3GM
        ' 3 = MGD
        ' 4 = IMGD
        ' 5 = AFD
        ' 6 = LPS
        ' 7 = LPM
        ' 8 = MLD
        ' 9 = CMH 
        ' 10 = CMD
        UnitsOfFlow = GetIntegerFromByteArray(position, byte_array)

        ' get code of units of pressure
        ' 0 = psi
        ' 1 = meter
        UnitsOfPressure = GetIntegerFromByteArray(position, byte_array)

        ' get Report statistics flag that determines how report results will be summarized
        ' 0 = NONE
        ' 1 = AVERAGED
        ' 2 = MINIMUM
        ' 3 = MAXIMUM
        ' 4 = RANGED
        Dim RStart As Integer = GetIntegerFromByteArray(position, byte_array)

        ' get time start = Simulation start time of day in seconds
        TimeStart = GetIntegerFromByteArray(position, byte_array)

        ' get time step that results were reported at (in seconds)
        TimeStep = GetIntegerFromByteArray(position, byte_array)

        ' get duration of simulation (in seconds)
        TimeDuration = GetIntegerFromByteArray(position, byte_array)
    End Sub

    ''' <summary>
    ''' READ PROLOG SECTION of the file - PART 02 - read NAMES
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <param name="NamesOfNodes"></param>
    ''' <param name="NamesOfLinks"></param>
    ''' <param name="CodesOfLinks"></param>
    ''' <param name="IndexOfTanks"></param>
    ''' <remarks></remarks>
    Private Sub ReadPrologSection_02(ByRef position As Integer, ByRef byte_array() As Byte, ByRef NamesOfNodes() As String, ByRef NamesOfLinks() As String, ByRef CodesOfLinks() As Integer, ByRef IndexOfTanks() As Integer)
        Dim cISCHAR As Integer = 32
        ' Names and chemical fields are fixed-width: 32 bytes in EPANET files, 41 bytes otherwise.
        ' The width drives both the reads and the byte-check formulas.
        If IsEpanetResultFile = False Then cISCHAR = 41

        ' get text of title of simulation TITLE !!! NUMBER OF BYTES = 240 !!! 3 lines of 80 bytes for each line
        GetStringFromByteArray(position, byte_array, 80)
        ' These title and path fields are read only to move the position. Their text is discarded.
        GetStringFromByteArray(position, byte_array, 80)
        GetStringFromByteArray(position, byte_array, 80)

        ' get filename of binary file with results - 260 bytes
        GetStringFromByteArray(position, byte_array, 260)
        ' get filename of INP file - 260 bytes
        GetStringFromByteArray(position, byte_array, 260)

        ' get chemical name
        GetStringFromByteArray(position, byte_array, cISCHAR)

        ' get chemical unit
        GetStringFromByteArray(position, byte_array, cISCHAR)

        Dim intProgressMax As Integer = NamesOfNodes.Length + NamesOfLinks.Length
        Dim i_progress As Integer = 0
        Dim i_progress_total As Integer = 0

        ' get NODE NAMES  - EPANET "NamesOfNodes"
        For i As Integer = 0 To NamesOfNodes.Length - 1
            i_progress_total += 1
            ' progress value
            If CInt(100 * i_progress_total / intProgressMax) <> i_progress Then
                i_progress = CInt(100 * i_progress_total / intProgressMax)
                unEdService.ProgressValue(i_progress)
            End If

            ' get ID of node
            NamesOfNodes(i) = GetStringFromByteArray(position, byte_array, cISCHAR)

        Next

        ' get LINK NAMES  - EPANET "NamesOfLinks"
        For i As Integer = 0 To NamesOfLinks.Length - 1
            i_progress_total += 1
            ' progress value
            If CInt(100 * i_progress_total / intProgressMax) <> i_progress Then
                i_progress = CInt(100 * i_progress_total / intProgressMax)
                unEdService.ProgressValue(i_progress)
            End If

            ' get ID of link
            NamesOfLinks(i) = GetStringFromByteArray(position, byte_array, cISCHAR)
        Next

        ' get LINK CODES - pipe = 0; pump = 1; valve = 2; pressure regulating valve = 3 <- absolutely cannot occure in apportionment bechavior model
        position += 8 * NamesOfLinks.Length

        ' link codes
        For i As Integer = 0 To NamesOfLinks.Length - 1
            ' The 8 bytes per link skipped just above come before the link codes. The codes are
            ' stored but not used further in this module.
            CodesOfLinks(i) = GetIntegerFromByteArray(position, byte_array)
        Next

        ' get indexes of tanks (in array of ID of nodes - EPANET "NamesOfNodes")
        For i As Integer = 0 To IndexOfTanks.Length - 1
            IndexOfTanks(i) = GetIntegerFromByteArray(position, byte_array)
        Next

        ' Each tank has a second 4-byte value after its index, skipped here. It is counted in the
        ' 8 bytes per tank of the byte check.
        position += 4 * IndexOfTanks.Length

        ' get base demand of nodes - NOT REAL STORED VALUES !!!
        position += 4 * NamesOfNodes.Length

        ' get heading
        position += 8 * NamesOfLinks.Length
    End Sub


    ''' <summary>
    ''' read energy used section of file of output result set of epanet simulation
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <remarks></remarks>
    Private Sub ReadEnergyUseSection(ByRef position As Integer, ByRef byte_array() As Byte)
        GetIntegerFromByteArray(position, byte_array) ' echo back pump link index
        GetSingleFromByteArray(position, byte_array) ' get utilization as a percent of total time
        GetSingleFromByteArray(position, byte_array) ' get average efficiency (%)
        GetSingleFromByteArray(position, byte_array) ' get average kW per volume unit
        GetSingleFromByteArray(position, byte_array) ' get average kW
        GetSingleFromByteArray(position, byte_array) ' get peak kW
        GetSingleFromByteArray(position, byte_array) ' get (enrgysum(12,in)*costday)
    End Sub

    ''' <summary>
    ''' Read the result set of values of each node and link in the period of the simulation
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <param name="NamesOfNodes">array of the names of nodes</param>
    ''' <param name="NamesOfLinks">array of the names of links</param>
    ''' <remarks></remarks>
    Private Sub ReadExtendedPeriodSection(ByRef position As Integer, ByRef byte_array() As Byte, NamesOfNodes() As String, NamesOfLinks() As String)
        ' Every node and link slot in the file takes exactly 4 bytes per variable, whether or not
        ' it is kept. Slots whose name was blanked by PrepareTSDataResultOfNodesAndLinks are
        ' skipped with position += 4 so alignment holds. The fixed TSData indices 0 to 3 must
        ' match the order in GetTSDataValueForNode and GetTSDataValueForLink. After the four kept
        ' link variables, four more 4-byte values per link are skipped in one 16-byte step.
        Dim singleValue As Single = 0
        Dim structValue As structTSLocation = New structTSLocation(enumStructType.Node, String.Empty)


        ' NODE RESULT VALUES
        Dim iMax As Integer = NamesOfNodes.Length - 1

        structValue.StructType = enumStructType.Node


        ' NODE DEMAND
        For i As Integer = 0 To iMax
            ' An empty name has no key in TSDataResult, so the lookup would throw. The value is
            ' skipped instead.
            If NamesOfNodes(i).Length > 0 Then

                ' set struct value
                structValue.StructName = NamesOfNodes(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)

                ' write it in memory of TS data
                TSDataResult(structValue).TSData(0).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' NODE HEAD
        For i As Integer = 0 To iMax
            If NamesOfNodes(i).Length > 0 Then

                ' set struct value
                structValue.StructName = NamesOfNodes(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)

                ' write it in memory of TS data
                TSDataResult(structValue).TSData(1).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' NODE PRESSURE
        For i As Integer = 0 To iMax
            If NamesOfNodes(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfNodes(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)

                ' write it in memory of TS data
                TSDataResult(structValue).TSData(2).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' NODE QUALITY
        For i As Integer = 0 To iMax
            If NamesOfNodes(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfNodes(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)
                ' write it in memory of TS data
                TSDataResult(structValue).TSData(3).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next


        ' LINK RESULT VALUES
        iMax = NamesOfLinks.Length - 1

        structValue.StructType = enumStructType.Link

        ' LINK FLOW
        For i As Integer = 0 To iMax
            If NamesOfLinks(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfLinks(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)
                ' write it in memory of TS data
                TSDataResult(structValue).TSData(0).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' LINK VELOCITY
        For i As Integer = 0 To iMax
            If NamesOfLinks(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfLinks(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)
                ' write it in memory of TS data
                TSDataResult(structValue).TSData(1).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' LINK HEADLOSS
        For i As Integer = 0 To iMax
            If NamesOfLinks(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfLinks(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)
                ' write it in memory of TS data
                TSDataResult(structValue).TSData(2).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' LINK QUALITY
        For i As Integer = 0 To iMax
            If NamesOfLinks(i).Length > 0 Then
                ' set struct value
                structValue.StructName = NamesOfLinks(i)
                ' get single value from byte array
                singleValue = GetSingleFromByteArray(position, byte_array)
                ' write it in memory of TS data
                TSDataResult(structValue).TSData(3).Add(singleValue)
            Else
                ' incorect position -> skip it !
                position += 4
            End If
        Next

        ' LINK SETTINGS - EPANET "NamesOfPumps"
        position += 16 * (iMax + 1)
    End Sub

    ''' <summary>
    ''' Read the epilog section at the end of file
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <param name="NoOfSteps">number of timestamps in result epanet ts</param>
    ''' <param name="boolReadFromPosition">TRUE if we need n times step position value from file, FALSE if we have current number of times step</param>
    ''' <remarks></remarks>
    Private Sub ReadEpilogSection(ByRef position As Integer, ByRef byte_array() As Byte, ByRef NoOfSteps As Integer, Optional boolReadFromPosition As Boolean = True)
        ' The epilog is the last 28 bytes of the file: four Singles followed by three Int32
        ' values. When boolReadFromPosition is False, or the position is already past the end,
        ' reading starts at Length - 28. Otherwise it starts at the current position, which after
        ' a passed byte check should already be there.
        If boolReadFromPosition = False OrElse position >= byte_array.Length Then position = byte_array.Length - 28

        GetSingleFromByteArray(position, byte_array)
        GetSingleFromByteArray(position, byte_array)
        GetSingleFromByteArray(position, byte_array)
        GetSingleFromByteArray(position, byte_array)

        ' set no of steps
        NoOfSteps = GetIntegerFromByteArray(position, byte_array)

        GetIntegerFromByteArray(position, byte_array) ' get warning flag 
        GetIntegerFromByteArray(position, byte_array) ' get magic number
    End Sub

    Private Function GetByteFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As Byte
        Dim tmp As Byte = byte_array(position)
        position += 1 ' byte - size
        Return tmp
    End Function

    ''' <summary>
    ''' Get integer value from bytearray
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <returns>integer value</returns>
    ''' <remarks></remarks>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As Integer
        ' BitConverter uses the machine byte order, little-endian on Windows. It throws when fewer
        ' than 4 bytes remain. In the binary load that exception ends the load in
        ' OpenEpanetBinaryOutputFile's Catch.
        Dim tmp As Integer = BitConverter.ToInt32(byte_array, position)
        position += 4 ' int32 - size
        Return tmp
    End Function

    ''' <summary>
    ''' Get single value from bytearray
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <returns>single value</returns>
    ''' <remarks></remarks>
    Private Function GetSingleFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte) As Single
        Dim tmp As Single = BitConverter.ToSingle(byte_array, position)
        position += 4 ' single - size
        Return tmp
    End Function

    ''' <summary>
    ''' Get String value from bytearray
    ''' </summary>
    ''' <param name="position">current position in text array</param>
    ''' <param name="byte_array">array of data of content of bin file</param>
    ''' <param name="string_length">length of string</param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Private Function GetStringFromByteArray(ByRef position As Integer, ByRef byte_array() As Byte, string_length As Integer) As String
        ' The position always advances by the full field width, wherever the text ends.
        ' PtrToStringAnsi reads up to the first zero byte, and trailing blanks are removed on
        ' return.
        Dim tmpPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(string_length)
        Dim tmpString As String = String.Empty
        Try
            ' If the copy throws, the position is not advanced and an empty string is returned.
            Runtime.InteropServices.Marshal.Copy(byte_array, position, tmpPtr, string_length)
            position += string_length
            tmpString = Runtime.InteropServices.Marshal.PtrToStringAnsi(tmpPtr)
        Catch ex As Exception
            GlobalWriteError("unEdBOBOEPANET:GetStringFromByteArray", ex, "")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(tmpPtr)
        End Try

        Return tmpString.Trim
    End Function

    ''' <summary>
    ''' Prepare the memory structure of hydraulic time series 
    ''' 1. Get names of nodes from table v_uzel and v_nadrz
    ''' 2. Get names of links from tables v_potrubi nad v_cerpadlo
    ''' 3. If the list of name of nodes ar non empty add name of nodes and prepare memory tad for data in each node
    ''' </summary>
    ''' <param name="NamesOfNodes"></param>
    ''' <param name="NamesOfLinks"></param>
    ''' <remarks></remarks>
    Private Sub PrepareTSDataResultOfNodesAndLinks(ByRef NamesOfNodes() As String, ByRef NamesOfLinks() As String)
        ' create list of structure and then back to names in arrays
        Dim listStruct As List(Of String)
        Dim listExistingFeatures As List(Of String) = unEdService.Table("v_uzel").SelectObjectIDs("ENABLED=True")
        Dim listExistingUpdateTanks As List(Of String) = unEdService.Table("v_nadrz").SelectObjectIDs("ENABLED=True")


        listStruct = New List(Of String)
        ' Enabled v_uzel IDs join the filter only when at least two are returned. Enabled v_nadrz
        ' IDs join when at least one is returned. When the filter ends up empty, every node in the
        ' file is kept.
        If listExistingFeatures IsNot Nothing AndAlso listExistingFeatures.Count > 1 Then listStruct.AddRange(listExistingFeatures)
        If listExistingUpdateTanks IsNot Nothing AndAlso listExistingUpdateTanks.Count > 0 Then listStruct.AddRange(listExistingUpdateTanks)


        If listStruct.Count > 0 Then
            ' if we have list of nodes - nodes will be used in dictionary of TSresult
            For i As Integer = 0 To NamesOfNodes.Length - 1
                ' Nodes not in the enabled list get their name blanked. This does two things:
                ' ReadExtendedPeriodSection then skips their values, and list_of_names passed
                ' later to EvaluateAndSetDataOfNodes holds only names that have a key in
                ' TSDataResult. List.Contains compares IDs exactly, case included.
                If listStruct.Contains(NamesOfNodes(i)) Then
                    ' get struct of node
                    Dim structNode As structTSLocation = New structTSLocation(enumStructType.Node, NamesOfNodes(i))
                    Dim kstructdata As clsResultTSData = GetTSDataValueForNode()

                    ' Dictionary.Add throws when the file lists the same node name twice. That
                    ' aborts the whole binary load through the Catch in
                    ' OpenEpanetBinaryOutputFile.
                    TSDataResult.Add(structNode, kstructdata)
                Else
                    ' set empty the name of name in ID array 
                    NamesOfNodes(i) = String.Empty
                End If
            Next
        Else
            ' all nodes not only selected nodes will be used in dictionary of TSresult
            For i As Integer = 0 To NamesOfNodes.Length - 1
                ' get struct of node
                Dim structNode As structTSLocation = New structTSLocation(enumStructType.Node, NamesOfNodes(i))
                Dim kstructdata As clsResultTSData = GetTSDataValueForNode()

                TSDataResult.Add(structNode, kstructdata)
            Next
        End If


        ' control of the links in the selected area 
        Dim listExistingPipes As List(Of String) = unEdService.Table("v_potrubi").SelectObjectIDs("ENABLED=True")
        Dim listExistingPumps As List(Of String) = unEdService.Table("v_cerpadlo").SelectObjectIDs("ENABLED=True")

        listStruct.Clear()
        If listExistingPipes IsNot Nothing AndAlso listExistingPipes.Count > 1 Then listStruct.AddRange(listExistingPipes)
        ' The link filter is applied only when it holds more than one ID. Otherwise every link in
        ' the file is kept, under the same blanking rule as the nodes.
        If listExistingPumps IsNot Nothing AndAlso listExistingPumps.Count > 0 Then listStruct.AddRange(listExistingPumps)


        ' links control - is links must be selected o all?
        If listStruct.Count > 1 Then
            ' if we have list of links - nodes will be used in dictionary of TSresult
            For i As Integer = 0 To NamesOfLinks.Length - 1
                ' Blanked link names are skipped in ReadExtendedPeriodSection and left out of
                ' EvaluateAndSetDataOfLinks.
                If listStruct.Contains(NamesOfLinks(i)) Then
                    ' get struct of link
                    Dim structLink As structTSLocation = New structTSLocation(enumStructType.Link, NamesOfLinks(i))
                    Dim kstructdata As clsResultTSData = GetTSDataValueForLink()

                    TSDataResult.Add(structLink, kstructdata)
                Else
                    ' set empty the name of name in ID array 
                    NamesOfLinks(i) = String.Empty
                End If
            Next
        Else
            ' all links not only selected links will be used in dictionary of TSresult
            For i As Integer = 0 To NamesOfLinks.Length - 1
                ' get struct of link
                Dim structLink As structTSLocation = New structTSLocation(enumStructType.Link, NamesOfLinks(i))
                Dim kstructdata As clsResultTSData = GetTSDataValueForLink()

                TSDataResult.Add(structLink, kstructdata)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Process of creation of typical clsResultTSData of epanet results for nodes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTSDataValueForNode() As clsResultTSData
        Dim clsTSData As clsResultTSData = New clsResultTSData

        ' function writes list of data 4 object of 1 step
        ' store list of data to clsResultTSData
        ' add type of TS of each time data object
        '     add list of objects of data 
        clsTSData.TSType.Add(enumTSType.EPANET_NodeDemand)
        ' The order of the four lists is the index contract for ReadExtendedPeriodSection: demand
        ' 0, head 1, pressure 2, quality 3. Evaluation looks up the index through TSType, but the
        ' reader writes to fixed indices.
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_NodeHead)
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_NodePressure)
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_NodeWaterQuality)
        clsTSData.TSData.Add(New List(Of Single))

        Return clsTSData
    End Function

    ''' <summary>
    ''' Process of creation of typical clsResultTSData of epanet results for links
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTSDataValueForLink() As clsResultTSData
        Dim clsTSData As clsResultTSData = New clsResultTSData

        ' function writes list of data 4 object of 1 step
        ' store list of data to clsResultTSData
        ' add type of TS of each time data object
        '     add list of objects of data 
        clsTSData.TSType.Add(enumTSType.EPANET_LinkFlow)
        ' Index contract for links: flow 0, velocity 1, headloss 2, quality 3. Keep it in step
        ' with ReadExtendedPeriodSection.
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_LinkVelocity)
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_LinkHeadloss)
        clsTSData.TSData.Add(New List(Of Single))

        clsTSData.TSType.Add(enumTSType.EPANET_LinkWaterQuality)
        clsTSData.TSData.Add(New List(Of Single))

        Return clsTSData
    End Function


    ''' <summary>
    ''' Checks if the necessary fields exists in tables and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureSimulationFieldsExists() As Boolean
        ' Each table is prepared only after the one before it succeeded. The helpers return True
        ' or throw, and any exception reaches the Catch in OpenEpanetBinaryOutputFile.
        Dim dt As DataTable = unEdService.Table("v_uzel").DataTable
        If MakeSureSimulationFieldsExists_node(dt) Then
            dt = unEdService.Table("v_nadrz").DataTable
            If MakeSureSimulationFieldsExists_node(dt) Then
                dt = unEdService.Table("v_potrubi").DataTable
                If MakeSureSimulationFieldsExists_link(dt) Then
                    dt = unEdService.Table("v_cerpadlo").DataTable
                    If MakeSureSimulationFieldsExists_link(dt) Then Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks if the necessary fields for simulation result of nodes exists in table v_uzel/v_nadrz and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureSimulationFieldsExists_node(ByRef dt As DataTable) As Boolean
        ' check if required fields exists in table. If not - add them
        If Not dt.Columns.Contains("sim_potreba_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_potreba_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_demand_max"), 0)) ' field 1 = water demand of node (Q) - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_potreba_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_potreba_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_demand_min"), 0)) ' field 2 = water demand of node (Q) - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_vyska_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_vyska_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_grade_line_max"), 0)) ' field 3 = water level in node (H) - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_vyska_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_vyska_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_grade_line_min"), 0)) ' field 4 = water level in node (H) - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_tlak_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_tlak_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_pressure_head_max"), 0)) ' field 5 = pressure in node (p) - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_tlak_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_tlak_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_pressure_head_min"), 0)) ' field 6 = pressure in node (p) - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_wq_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_wq_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_water_quality_max"), 0)) ' field 7 = water quality - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_wq_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_wq_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_water_quality_min"), 0)) ' field 8 = water quality - minimum of its values in time simulation

        ' set all values of fields for all features to 0
        Dim ub As Integer = dt.Rows.Count - 1
        Dim i_percent_step As Integer = 0
        For i = 0 To ub
            ' step progress
            If CInt(100 * i / (ub + 1)) <> i_percent_step Then
                i_percent_step = CInt(100 * i / (ub + 1))
                unEdService.ProgressValue(i_percent_step)
            End If

            ' set values of fields 
            Dim r As DataRow = dt.Rows(i)
            ' Every row is reset, including disabled features. Later only enabled features that
            ' appear in the results are given values.
            r.Item("sim_potreba_max") = 0
            r.Item("sim_potreba_min") = 0
            r.Item("sim_vyska_max") = 0
            r.Item("sim_vyska_min") = 0
            r.Item("sim_tlak_max") = 0
            r.Item("sim_tlak_min") = 0
            r.Item("sim_wq_max") = 0
            r.Item("sim_wq_min") = 0
        Next

        Return True
    End Function

    ''' <summary>
    ''' Checks if the necessary fields for simulation result of links exists in table v_potrubi/v_cerpadlo and if not creates them
    ''' </summary>
    ''' <returns>True - if no error occur</returns>
    ''' <remarks></remarks>
    Private Function MakeSureSimulationFieldsExists_link(ByRef dt As DataTable) As Boolean
        ' check if required fields exists in table. If not - add them
        If Not dt.Columns.Contains("sim_prutok_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_prutok_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_q_max"), 0)) ' field 1 = flow in link (Q) - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_prutok_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_prutok_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_q_min"), 0)) ' field 2 = flow in link (Q) - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_rychlost_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_rychlost_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_v_max"), 0)) ' field 3 = water velocity in link (v) - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_rychlost_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_rychlost_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_v_min"), 0)) ' field 4 = water velocity in link (v) - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_ztrata_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_ztrata_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_pressure_loss_max"), 0)) ' field 5 = pressure loss in link - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_ztrata_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_ztrata_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_pressure_loss_min"), 0)) ' field 6 = pressure loss in link - minimum of its values in time simulation
        If Not dt.Columns.Contains("sim_wq_max") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_wq_max", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_water_quality_max"), 0)) ' field 7 = water quality - maximum of its values in time simulation
        If Not dt.Columns.Contains("sim_wq_min") Then dt.Columns.Add(GetNewColumn(Of Double)("sim_wq_min", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_sim_water_quality_min"), 0)) ' field 8 = water quality - minimum of its values in time simulation

        ' set all values of fields for all features to 0
        Dim ub As Integer = dt.Rows.Count - 1
        Dim i_percent_step As Integer = 0
        For i = 0 To ub
            ' step progress
            If CInt(100 * i / (ub + 1)) <> i_percent_step Then
                i_percent_step = CInt(100 * i / (ub + 1))
                unEdService.ProgressValue(i_percent_step)
            End If

            ' set values of fields 
            Dim r As DataRow = dt.Rows(i)
            r.Item("sim_prutok_max") = 0
            r.Item("sim_prutok_min") = 0
            r.Item("sim_rychlost_max") = 0
            r.Item("sim_rychlost_min") = 0
            r.Item("sim_ztrata_max") = 0
            r.Item("sim_ztrata_min") = 0
            r.Item("sim_wq_max") = 0
            r.Item("sim_wq_min") = 0
        Next

        Return True
    End Function

    ''' <summary>
    ''' Evaluate and set values of tables from memories values in dictionaries of variable TSDataResult
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EvaluateAndSetDataOfNodes(list_of_names As List(Of String))
        Dim arrFeatures As List(Of sellaTia.TypeLib.IFeature) = New List(Of sellaTia.TypeLib.IFeature)
        Dim arrUzel As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("v_uzel").SelectFeatures("ENABLED=True")
        Dim arrNadrz As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("v_nadrz").SelectFeatures("ENABLED=True")

        ' FILL LISTS INTO THE FIELD
        If arrUzel IsNot Nothing AndAlso arrUzel.Count > 0 Then arrFeatures.AddRange(arrUzel)
        If arrNadrz IsNot Nothing AndAlso arrNadrz.Count > 0 Then arrFeatures.AddRange(arrNadrz)


        If arrFeatures.Count > 0 Then
            Dim structNode As structTSLocation = New structTSLocation(enumStructType.Node, String.Empty)

            ' progress
            Dim iResultPosition As Integer = 0
            Dim i_progress As Integer = 0
            Dim iMax As Integer = arrFeatures.Count - 1

            ' EVALUATE VALUES OF NODES 
            ' read the section line by line
            For i = 0 To iMax
                ' progress value
                If CInt(100 * i / (iMax + 1)) <> i_progress Then
                    i_progress = CInt(100 * i / (iMax + 1))
                    unEdService.ProgressValue(i_progress)
                End If

                ' list_of_names holds only non-blank names that have a key in TSDataResult, so the
                ' lookups below cannot miss. Features from v_uzel and v_nadrz are both matched by
                ' unEdID.
                If list_of_names.Contains(arrFeatures(i).sellaTiaID) Then
                    ' control struct name
                    structNode.StructName = arrFeatures(i).sellaTiaID

                    ' STRUCT EXISTS IN ARRAY OF TSResult
                    ' SELECT OF MAX - MIN VALUES
                    ' VALUE POSITION OF PARAMETER OF LIST
                    iResultPosition = TSDataResult(structNode).TSType.IndexOf(enumTSType.EPANET_NodeDemand)
                    ' Max and Min cover every period read for this node. Demand and quality are
                    ' rounded to 5 decimals, head and pressure to 3.
                    arrFeatures(i).DataRow("sim_potreba_max") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Max, 5)
                    arrFeatures(i).DataRow("sim_potreba_min") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Min, 5)

                    iResultPosition = TSDataResult(structNode).TSType.IndexOf(enumTSType.EPANET_NodeHead)
                    arrFeatures(i).DataRow("sim_vyska_max") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Max, 3)
                    arrFeatures(i).DataRow("sim_vyska_min") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Min, 3)

                    iResultPosition = TSDataResult(structNode).TSType.IndexOf(enumTSType.EPANET_NodePressure)
                    arrFeatures(i).DataRow("sim_tlak_max") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Max, 3)
                    arrFeatures(i).DataRow("sim_tlak_min") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Min, 3)

                    iResultPosition = TSDataResult(structNode).TSType.IndexOf(enumTSType.EPANET_NodeWaterQuality)
                    arrFeatures(i).DataRow("sim_wq_max") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Max, 5)
                    arrFeatures(i).DataRow("sim_wq_min") = Math.Round(TSDataResult(structNode).TSData(iResultPosition).Min, 5)

                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Evaluate and set values of tables from memories values in dictionaries of variable TSDataResult
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EvaluateAndSetDataOfLinks(list_of_names As List(Of String))
        Dim arrFeatures As List(Of sellaTia.TypeLib.IFeature) = New List(Of sellaTia.TypeLib.IFeature)
        Dim arrPotrubi As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True")
        Dim arrCerpadlo As List(Of sellaTia.TypeLib.IFeature) = unEdService.Table("v_cerpadlo").SelectFeatures("ENABLED=True")

        ' FILL LISTS INTO THE FIELD
        If arrPotrubi IsNot Nothing AndAlso arrPotrubi.Count > 0 Then arrFeatures.AddRange(arrPotrubi)
        If arrCerpadlo IsNot Nothing AndAlso arrCerpadlo.Count > 0 Then arrFeatures.AddRange(arrCerpadlo)


        If arrFeatures.Count > 0 Then
            Dim structLink As structTSLocation = New structTSLocation(enumStructType.Link, String.Empty)

            ' progress
            Dim iResultPosition As Integer = 0
            Dim i_progress As Integer = 0
            Dim iMax As Integer = arrFeatures.Count - 1

            ' EVALUATE VALUES OF LINKS 
            ' read the section line by line
            For i = 0 To iMax
                ' progress value
                If CInt(100 * i / (iMax + 1)) <> i_progress Then
                    i_progress = CInt(100 * i / (iMax + 1))
                    unEdService.ProgressValue(i_progress)
                End If

                ' The same matching rule as for nodes applies, over v_potrubi and v_cerpadlo
                ' features. Flow is rounded to 3 decimals, the other values to 5.
                If list_of_names.Contains(arrFeatures(i).sellaTiaID) Then
                    ' control struct name
                    structLink.StructName = arrFeatures(i).sellaTiaID

                    ' STRUCT EXISTS IN ARRAY OF TSResult
                    ' SELECT OF MAX - MIN VALUES
                    ' VALUE POSITION OF PARAMETER OF LIST
                    iResultPosition = TSDataResult(structLink).TSType.IndexOf(enumTSType.EPANET_LinkFlow)
                    arrFeatures(i).DataRow("sim_prutok_max") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Max, 3)
                    arrFeatures(i).DataRow("sim_prutok_min") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Min, 3)

                    iResultPosition = TSDataResult(structLink).TSType.IndexOf(enumTSType.EPANET_LinkVelocity)
                    arrFeatures(i).DataRow("sim_rychlost_max") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Max, 5)
                    arrFeatures(i).DataRow("sim_rychlost_min") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Min, 5)

                    iResultPosition = TSDataResult(structLink).TSType.IndexOf(enumTSType.EPANET_LinkHeadloss)
                    arrFeatures(i).DataRow("sim_ztrata_max") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Max, 5)
                    arrFeatures(i).DataRow("sim_ztrata_min") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Min, 5)

                    iResultPosition = TSDataResult(structLink).TSType.IndexOf(enumTSType.EPANET_LinkWaterQuality)
                    arrFeatures(i).DataRow("sim_wq_max") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Max, 5)
                    arrFeatures(i).DataRow("sim_wq_min") = Math.Round(TSDataResult(structLink).TSData(iResultPosition).Min, 5)

                End If
            Next
        End If


    End Sub

#End Region


End Module
