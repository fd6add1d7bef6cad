Partial Module unEdImportMIKE11

#Region " Global constants and variables "

    ''' <summary>
    ''' List of M11 points incluiding their attributes
    ''' </summary>
    ''' <remarks></remarks>
    Private ListOfM11Points As Dictionary(Of String, cM11Point) = Nothing

    ''' <summary>
    ''' List of M11 branches incluiding their attributes
    ''' </summary>
    ''' <remarks></remarks>
    Private ListOfM11Branches As Dictionary(Of String, cM11Branch) = Nothing

    ''' <summary>
    ''' List of M11 cross-sections incluiding their attributes
    ''' </summary>
    ''' <remarks></remarks>
    Private ListOfM11CrossSections As List(Of cM11CrossSection)

    ''' <summary>
    ''' List of M11 boundaries incluiding their attributes
    ''' </summary>
    ''' <remarks></remarks>
    Private ListOfM11Boundaries As List(Of cM11Boundary)

#End Region

#Region "Main procedures and functions"

    ''' <summary>
    ''' Reads the simulation file, takes the network, cross-section and boundary file names from its
    ''' [Input] section and builds all M11 feature tables. Path.Combine keeps a rooted name
    ''' unchanged and puts a relative one into the folder of the simulation file.
    ''' </summary>
    Friend Sub OpenSIM11File(ByVal strFile As String)
        Try
            ' Each import starts from empty lists.
            ListOfM11Points = Nothing
            ListOfM11Branches = Nothing
            ListOfM11CrossSections = Nothing
            ListOfM11Boundaries = Nothing
            'get all data from text file into array
            Dim arrFileLines() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            'if file has more than one line
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                ' These stay empty when [Input] has no matching key, and an empty name skips that
                ' file.
                Dim strNWKFile As String = String.Empty
                Dim strXNSFile As String = String.Empty
                Dim strBNDFile As String = String.Empty

                'loop over all lines in text file
                For i As Integer = 0 To arrFileLines.Length - 1
                    'skipping [Models], [Simulation_Period] sections
                    If Not arrFileLines(i).Contains("[Models]") = True Then
                        ' [Models] lines are passed over and only [Input] is read.
                        ' [Simulation_Period] is recognised but nothing is taken from it.
                        If arrFileLines(i).Contains("[Input]") = True Then
                            ' ReadSection_Input returns the index of the EndSect that closes
                            ' [Input], and Next then moves past it.
                            i = ReadSection_Input(arrFileLines, i, strNWKFile, strXNSFile, strBNDFile)
                        ElseIf arrFileLines(i).Contains("[Simulation_Period]") = True Then

                        End If

                    End If

                Next i

                'read M11 network
                If strNWKFile.Length > 0 Then
                    Dim fiSim As New IO.FileInfo(strFile)
                    strNWKFile = IO.Path.Combine(fiSim.DirectoryName, strNWKFile.Trim)
                    ' A missing network file is not treated as an error. Nothing is read, and the
                    ' lists stay empty.
                    If IO.File.Exists(strNWKFile) = True Then OpenNWKFile(strNWKFile)

                    ' Cross-sections and boundaries are placed on branch and point geometry, so
                    ' they are only read once one of the lists exists.
                    If ListOfM11Points IsNot Nothing OrElse ListOfM11Branches IsNot Nothing Then
                        'read M11 cross-sections
                        If strXNSFile.Length > 0 Then
                            ' For a name containing ".xns11" in any letter case, the file with the
                            ' same base name and a .txt extension is read instead, e.g.
                            ' "river.xns11" becomes "river.txt". Any other name is read as given.
                            Dim intPos As Integer = strXNSFile.ToLower.IndexOf(".xns11")
                            If intPos >= 0 Then strXNSFile = strXNSFile.Substring(0, intPos) & ".txt"
                            strXNSFile = IO.Path.Combine(fiSim.DirectoryName, strXNSFile.Trim)
                            If IO.File.Exists(strXNSFile) = True Then OpenXNSFile(strXNSFile)
                        End If

                        'read M11 boundaries
                        If strBNDFile.Length > 0 Then
                            strBNDFile = IO.Path.Combine(fiSim.DirectoryName, strBNDFile.Trim)
                            If IO.File.Exists(strBNDFile) = True Then OpenBNDFile(strBNDFile)
                        End If

                        ' Each Create method reads the module lists only, not the tables made
                        ' before it. The cross-section and boundary tables are skipped when their
                        ' list is empty.
                        CreateM11PointsTable()
                        CreateM11BrancheTable()
                        CreateM11ConnectionsTable()
                        CreateM11CrossSectionsTable()
                        CreateM11BoundariesTable()
                    End If

                End If

            End If
        Catch ex As Exception
            ' Errors are written to the log and not passed on. Tables added before the error stay
            ' added.
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:OpenSIM11File", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Scans from the line after the [Input] header up to the first EndSect and returns that
    ''' EndSect's index. If no EndSect follows, the line after the header is returned. The three
    ''' file names are passed ByRef and end up with the value of the last matching line.
    ''' </summary>
    Private Function ReadSection_Input(ByVal arrFileLines() As String, ByVal position As Integer, ByRef strNWKFile As String, ByRef strXNSFile As String, ByRef strBNDFile As String) As Integer
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_getting_M11_files"))
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intProgress As Integer = 0
            Dim intPosition As Integer = 0
            Dim strLine As String = String.Empty

            For i As Integer = position To intLinesCount
                'show progress
                If CInt(100 * i / (intLinesCount + 1)) <> intProgress Then
                    intProgress = CInt(100 * i / (intLinesCount + 1))
                    unEdImportMain.unEdService.ProgressValue(intProgress)
                End If

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("nwk =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    ' Takes everything after the first "=" and removes single quotes, e.g. "nwk =
                    ' 'river.nwk11'" gives "river.nwk11" after trimming.
                    strLine = arrFileLines(i).Substring(intPosition + 1)
                    strNWKFile = strLine.Replace("'", String.Empty)
                    If strNWKFile.Length > 0 Then
                        strNWKFile = strNWKFile.Trim
                    End If
                ElseIf arrFileLines(i).Contains("xs =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    strLine = arrFileLines(i).Substring(intPosition + 1)
                    strXNSFile = strLine.Replace("'", String.Empty)
                    If strXNSFile.Length > 0 Then
                        strXNSFile = strXNSFile.Trim
                    End If
                ElseIf arrFileLines(i).Contains("bnd =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    strLine = arrFileLines(i).Substring(intPosition + 1)
                    strBNDFile = strLine.Replace("'", String.Empty)
                    If strBNDFile.Length > 0 Then
                        strBNDFile = strBNDFile.Trim
                    End If
                ElseIf arrFileLines(i).Contains("hd =") = True Then
                    'result file for hydrodynamic simulation?
                Else
                    If arrFileLines(i).Contains("EndSect") = True Then
                        ' Returned to the caller, whose loop resumes after this line.
                        position = i
                        Exit For
                    End If
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_Input", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Dispatches on section headers. Every reader returns the index of its own closing EndSect, so
    ''' nested EndSect lines are consumed by the reader and never seen here.
    ''' </summary>
    Private Sub OpenNWKFile(ByVal strFile As String)
        Try
            'get all data from text file into array
            Dim arrFileLines() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            'if file has more than one line
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then

                'loop over all lines in text file
                For i As Integer = 0 To arrFileLines.Length - 1
                    'skipping [DATA_AREA] section
                    If Not arrFileLines(i).Contains("[DATA_AREA]") = True Then
                        'execute appropriate reading function according found keyword in line
                        If arrFileLines(i).Contains("[POINTS]") = True Then
                            i = ReadSection_POINTS(arrFileLines, i)
                        ElseIf arrFileLines(i).Contains("[BRANCHES]") = True Then
                            i = ReadSection_BRANCHES(arrFileLines, i)
                        ElseIf arrFileLines(i).Contains("[COMPUTATIONAL_SETUP]") = True Then
                            ' COMPUTATIONAL_SETUP merges into branches by name. It only adds
                            ' chainages for branches already read from a [BRANCHES] section
                            ' earlier in the file.
                            i = ReadSection_COMPUTATIONAL_SETUP(arrFileLines, i)
                        End If

                    End If

                Next i

            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:OpenNWKFile", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds ListOfM11Points from the "point =" lines of the [POINTS] section and returns the
    ''' index of its EndSect.
    ''' </summary>
    Private Function ReadSection_POINTS(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_ntw_connection_points"))
            'create global list of M11 points
            If ListOfM11Points Is Nothing Then
                ListOfM11Points = New Dictionary(Of String, cM11Point)
            Else
                ' Points of an earlier import are dropped; the point list is only ever replaced as
                ' a whole section.
                ListOfM11Points.Clear()
            End If
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intProgress As Integer = 0
            Dim intPosition As Integer = 0
            Dim dblNumber As Double = 0.0R
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing


            For i As Integer = position To intLinesCount
                'show progress
                If CInt(100 * i / (intLinesCount + 1)) <> intProgress Then
                    intProgress = CInt(100 * i / (intLinesCount + 1))
                    unEdImportMain.unEdService.ProgressValue(intProgress)
                End If

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("point =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    ' Columns after "=" are 0 name, 1 X, 2 Y, 3 type, 4 chainage. E.g. " P1,
                    ' 1000.5, 2000.25, 1, 350" gives name "P1", X 1000.5, Y 2000.25, type 1 and
                    ' chainage 350. Fewer than five columns throws IndexOutOfRangeException, and
                    ' the catch ends the section read.
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Split(CChar(","))

                    'this line contains information about single point
                    'get point name and create new instance of point object
                    Dim objPoint As New cM11Point(arrColumns(0).Trim)

                    'fill point object properties
                    Dim intType As Integer = 0
                    ' Integer.TryParse with default styles accepts surrounding spaces, so the
                    ' column need not be trimmed. A value that does not parse leaves the
                    ' constructor default: type 0, chainage -1.
                    If Integer.TryParse(arrColumns(3), intType) = True Then objPoint.type = intType
                    'check if double input is actually number, if not handle CZE region settings
                    If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(4)), dblNumber) = True Then objPoint.chainage = dblNumber
                    If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(1)), dblNumber) = True Then objPoint.pt.X = dblNumber
                    If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(2)), dblNumber) = True Then objPoint.pt.Y = dblNumber

                    ' The name is kept as written, not uppercased, and branch point lists are
                    ' looked up with exact, case-sensitive keys. A repeated name makes
                    ' Dictionary.Add throw, and the catch ends the section.
                    ListOfM11Points.Add(objPoint.name, objPoint)

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of POINTS section
                    position = i
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_POINTS", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads each [branch] block through ReadSection_SingleBranch_BRANCHES. The block reader
    ''' consumes its own EndSect, so the EndSect seen here closes [BRANCHES].
    ''' </summary>
    Private Function ReadSection_BRANCHES(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_ntw_branches"))
            'create global list of M11 branches
            If ListOfM11Branches Is Nothing Then
                ListOfM11Branches = New Dictionary(Of String, cM11Branch)
            Else
                ' Branches of an earlier import are dropped.
                ListOfM11Branches.Clear()
            End If
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intProgress As Integer = 0
            Dim intPosition As Integer = 0
            Dim strLine As String = String.Empty

            For i As Integer = position To intLinesCount
                'show progress
                If CInt(100 * i / (intLinesCount + 1)) <> intProgress Then
                    intProgress = CInt(100 * i / (intLinesCount + 1))
                    unEdImportMain.unEdService.ProgressValue(intProgress)
                End If

                'copy to local array
                'watch variable lines
                'and read all [branch] sections
                If arrFileLines(i).Contains("[branch]") = True Then
                    i = ReadSection_SingleBranch_BRANCHES(arrFileLines, i)
                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of BRANCHES section
                    position = i
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_BRANCHES", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads one [branch] block. The branch is only added at the block's EndSect, and only if a
    ''' "definitions =" line was seen. Connections and points lines before that line are ignored.
    ''' </summary>
    Private Function ReadSection_SingleBranch_BRANCHES(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'create new branch using data from file, it is added into collection only after it is read completealy and if contains some points
            Dim objBranch As cM11Branch = Nothing
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intProgress As Integer = 0
            Dim intPosition As Integer = 0
            Dim intNumber As Integer
            Dim dblNumber As Double = 0.0R
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing

            For i As Integer = position To intLinesCount
                'show progress
                If CInt(100 * i / (intLinesCount + 1)) <> intProgress Then
                    intProgress = CInt(100 * i / (intLinesCount + 1))
                    unEdImportMain.unEdService.ProgressValue(intProgress)
                End If

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("definitions =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    'all information about branch are separated by , and are enclosed in apostrophes
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Replace("'", "").Split(CChar(","))

                    'this line contains basic information about branch, create new branch object instance
                    objBranch = New cM11Branch(arrColumns(0).Trim.ToUpper)

                    'fill branch object properties
                    If objBranch IsNot Nothing Then
                        ' After quotes are removed, the columns are 0 name, 1 topo id, 2 upstream
                        ' chainage, 3 downstream chainage, 4 flow direction, 5 max dx. E.g.
                        ' "'River', 'T1', 0, 1500, 0, 100" gives name "RIVER", upstream 0 and
                        ' downstream 1500. The name is uppercased so that boundaries,
                        ' cross-sections and connections, which are uppercased too, find it.
                        objBranch.topo_id = arrColumns(1).Trim
                        'check if double input is actually number, if not handle CZE region settings
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(2)), dblNumber) = True Then objBranch.upstr_chainage = dblNumber
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(3)), dblNumber) = True Then objBranch.dwnstr_chainage = dblNumber
                        If Integer.TryParse(arrColumns(4), intNumber) = True Then objBranch.flow_direction = intNumber
                        ' max_dx is parsed as Integer, so a value with decimals leaves it at 0.
                        If Integer.TryParse(arrColumns(5), intNumber) = True Then objBranch.max_dx = intNumber
                    End If

                ElseIf arrFileLines(i).Contains("connections =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    'all information about branch are separated by , and are enclosed in apostrophes
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Replace("'", "").Split(CChar(","))

                    'parse point name to which this point is connected to
                    If objBranch IsNot Nothing Then
                        'upstrem connected branches?
                        If arrColumns(0).Trim.Length > 0 Then
                            ' Columns are 0 upstream branch, 1 its chainage, 2 downstream branch,
                            ' 3 its chainage. An empty name means no connection at that end, and
                            ' its chainage is then not read. Connection names are uppercased to
                            ' match the branch keys.
                            objBranch.upstr_connection_branch = arrColumns(0).Trim.ToUpper
                            'check if double input is actually number, if not handle CZE region settings
                            If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(1)), dblNumber) = True Then objBranch.upstr_connection_chainage = dblNumber
                        End If
                        'downstrem connected branches?
                        If arrColumns(2).Trim.Length > 0 Then
                            objBranch.dwnstr_connection_branch = arrColumns(2).Trim.ToUpper
                            'check if double input is actually number, if not handle CZE region settings
                            If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(3)), dblNumber) = True Then objBranch.dwnstr_connection_chainage = dblNumber
                        End If
                    End If

                ElseIf arrFileLines(i).Contains("points =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    'all points on branch are separated by ,
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Split(CChar(","))

                    If objBranch IsNot Nothing Then
                        'this line contains list of individual points included int this branch, parse all points and add to branch object
                        For j As Integer = 0 To arrColumns.Length - 1
                            ' Point names are trimmed but keep their case, matching the keys of
                            ' ListOfM11Points. They stay in file order, which the geometry code
                            ' treats as ascending chainage.
                            objBranch.list_of_points.Add(arrColumns(j).Trim)
                        Next
                    End If

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of single branch
                    If objBranch IsNot Nothing Then
                        'add branch into global list only after reading it completealy
                        ListOfM11Branches.Add(objBranch.name, objBranch)
                    End If

                    ' Returned to ReadSection_BRANCHES, whose Next moves to the line after this
                    ' EndSect. A repeated branch name makes Dictionary.Add throw, and the catch
                    ' then returns the line after the [branch] header.
                    position = i
                    'leave loop now, current branch is read completely and all information are stored in branch object
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_SingleBranch_BRANCHES", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads the [branch] blocks of the computational grid. The chainages of cross-section points
    ''' are appended to list_of_cs_chainages of the branch with that name. Branches not read before
    ''' are ignored.
    ''' </summary>
    Private Function ReadSection_COMPUTATIONAL_SETUP(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_comp_grid"))
            Dim list_of_chanaiges As List(Of Double) = Nothing
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intProgress As Integer = 0
            Dim intPosition As Integer = 0
            Dim strBranchName As String = String.Empty
            Dim strBranchNamePrev As String = String.Empty

            For i As Integer = position To intLinesCount
                'show progress
                If CInt(100 * i / (intLinesCount + 1)) <> intProgress Then
                    intProgress = CInt(100 * i / (intLinesCount + 1))
                    unEdImportMain.unEdService.ProgressValue(intProgress)
                End If

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("[branch]") = True Then
                    'beggining of computational setup for this branch
                    i += 1
                    ' The line right after [branch] is taken as the name line, e.g. "name =
                    ' 'River'" gives "RIVER". i now points at it, so the block reader starts after
                    ' it.
                    intPosition = arrFileLines(i).IndexOf("=")
                    strBranchName = arrFileLines(i).Substring(intPosition + 1)
                    strBranchName = strBranchName.Replace("'", "").Trim.ToUpper

                    If Not String.Equals(strBranchNamePrev, strBranchName) Then
                        strBranchNamePrev = strBranchName
                    End If

                    ' list_of_chanaiges is replaced by a new list whenever the block has a
                    ' [points] subsection.
                    i = ReadSection_SingleBranch_COMPUTATIONAL_SETUP(arrFileLines, i, list_of_chanaiges)

                    'update points count of particular branch
                    If list_of_chanaiges IsNot Nothing AndAlso list_of_chanaiges.Count > 0 Then
                        If ListOfM11Branches.ContainsKey(strBranchName) Then
                            ' cM11Branch creates this list in its constructor. A branch read from
                            ' [BRANCHES] therefore takes the Else path, and its chainages are
                            ' appended.
                            If ListOfM11Branches(strBranchName).list_of_cs_chainages Is Nothing Then
                                ListOfM11Branches(strBranchName).list_of_cs_chainages = list_of_chanaiges
                            Else
                                'check if last chainage in list of actual branch is same as first chainage in list of read branch
                                If ListOfM11Branches(strBranchName).list_of_cs_chainages.Count > 0 Then
                                    intPosition = ListOfM11Branches(strBranchName).list_of_cs_chainages.Count - 1
                                    ' When a branch is split over several blocks, the shared end
                                    ' chainage appears in both, and the duplicate is dropped. E.g.
                                    ' [0, 100, 250] and [250, 400] give [0, 100, 250, 400].
                                    ' Object.Equals on the boxed doubles compares exactly, without
                                    ' tolerance.
                                    If Object.Equals(ListOfM11Branches(strBranchName).list_of_cs_chainages(intPosition), list_of_chanaiges(0)) Then
                                        list_of_chanaiges.RemoveAt(0)
                                    End If
                                End If
                                ListOfM11Branches(strBranchName).list_of_cs_chainages.AddRange(list_of_chanaiges)
                            End If
                        End If
                    End If

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of COMPUTATIONAL_SETUP section
                    position = i
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_COMPUTATIONAL_SETUP", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Walks one [branch] block of the computational setup up to its EndSect. The [points] reader
    ''' consumes the EndSect of its subsection.
    ''' </summary>
    Private Function ReadSection_SingleBranch_COMPUTATIONAL_SETUP(ByVal arrFileLines() As String, ByVal position As Integer, ByRef list_of_chanaiges As List(Of Double)) As Integer
        Try
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1

            For i As Integer = position To intLinesCount
                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("[points]") = True Then
                    i = ReadSection_Points_COMPUTATIONAL_SETUP(arrFileLines, i, list_of_chanaiges)
                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of single branch in section COMPUTATIONAL_SETUP
                    position = i
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_SingleBranch_COMPUTATIONAL_SETUP", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Collects the chainages of grid points marked as cross-sections. It always starts a new list,
    ''' which replaces the caller's list through ByRef.
    ''' </summary>
    Private Function ReadSection_Points_COMPUTATIONAL_SETUP(ByVal arrFileLines() As String, ByVal position As Integer, ByRef list_of_chanaiges As List(Of Double)) As Integer
        Try
            list_of_chanaiges = New List(Of Double)
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intPosition As Integer = 0
            Dim dblNumber As Double = 0.0R
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing
            Dim strColumnsSeparator As String() = New String() {", "}

            For i As Integer = position To intLinesCount
                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("point =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    ' Splits on ", " exactly, unlike the other readers, and column 0 is passed on
                    ' untrimmed. Column 3 is compared to "1" without trimming, so it must hold
                    ' exactly that text. E.g. " 350.5, 2, 0, 1" keeps 350.5.
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Split(strColumnsSeparator, StringSplitOptions.None)

                    'this line contains information about single point
                    If String.Equals(arrColumns(3), "1") = True Then
                        'this point has some computation, if value is 1 then this is cross-section, if value is 0, then this is just internal node (not related for export into points attributes table)
                        'check if double input is actually number, if not handle CZE region settings
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(0)), dblNumber) = True Then list_of_chanaiges.Add(dblNumber)
                    End If

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of single branch in section COMPUTATIONAL_SETUP
                    position = i
                    Exit For
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_Points_COMPUTATIONAL_SETUP", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads the cross-section text file block by block. Each block begins with its topo id, branch
    ''' name and chainage lines. ReadSection_CrossSection returns the index of the asterisk line
    ''' after the block, and Next moves to the first line of the following block.
    ''' </summary>
    Private Sub OpenXNSFile(ByVal strFile As String)
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_cross_sections"))
            'create global list of M11 cross-sections
            If ListOfM11CrossSections Is Nothing Then
                ListOfM11CrossSections = New List(Of cM11CrossSection)
            Else
                ListOfM11CrossSections.Clear()
            End If

            'get all data from text file into array
            Dim arrFileLines() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            'if file has more than one line
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                'what last line is?
                Dim intLastLine As Integer = arrFileLines.Length - 1
                ' Reading stops once fewer than ten lines remain after i. E.g. with 500 lines
                ' (last index 499) no block is started at i 490 or later, and trailing lines are
                ' never parsed.
                Dim intProgress As Integer = 0

                'loop over all lines in text file
                For i As Integer = 0 To intLastLine
                    'at the end of the file are few shirt lines, skip them
                    If intLastLine - i < 10 Then Exit For
                    'show progress
                    If CInt(100 * i / (intLastLine + 1)) <> intProgress Then
                        intProgress = CInt(100 * i / (intLastLine + 1))
                        unEdImportMain.unEdService.ProgressValue(intProgress)
                    End If

                    i = ReadSection_CrossSection(arrFileLines, i)
                Next i
            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:OpenXNSFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one block starting at its topo id line. The block is only stored when an asterisk line
    ''' comes after "LEVEL PARAMS"; asterisk lines met earlier are passed over. If nothing is
    ''' stored, the index of the line after the chainage is returned.
    ''' </summary>
    Private Function ReadSection_CrossSection(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'create new cross-section using data from file, it is added into collection only after it is read completealy
            Dim objCrossSection As New cM11CrossSection(String.Empty, 0.0R)

            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intPosition As Integer = 0
            Dim blnOk As Boolean = False
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing

            'reading single cross-section definitions
            objCrossSection.branch_topo_id = arrFileLines(position).Trim.ToUpper
            position += 1
            ' Uppercased like the branch keys, so GetM11PointListFromCrossSectionDefinition finds
            ' the branch by this name.
            objCrossSection.branch_name = arrFileLines(position).Trim.ToUpper
            position += 1
            'check if double input is actually number, if not handle CZE region settings
            If Double.TryParse(unEdImportMain.StringToNumber(arrFileLines(position).Trim), objCrossSection.chainage) = False Then objCrossSection.chainage = -1.0R
            ' A chainage that does not parse is stored as -1.
            position += 1

            'reading all data in section until reach end of the section
            For i As Integer = position To intLinesCount
                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("FLOW DIRECTION") = True Then
                    ' Each keyword line is followed by its value line. i += 1 consumes the value
                    ' so it is not tested as a keyword, e.g. "DATUM" followed by "0.5" gives datum
                    ' 0.5. Numbers that do not parse become 0.
                    i += 1
                    If Integer.TryParse(arrFileLines(i).Trim, objCrossSection.flow_direction) = False Then objCrossSection.flow_direction = 0
                ElseIf arrFileLines(i).Contains("DATUM") = True Then
                    i += 1
                    If Double.TryParse(unEdImportMain.StringToNumber(arrFileLines(i).Trim), objCrossSection.datum) = False Then objCrossSection.datum = 0.0R
                ElseIf arrFileLines(i).Contains("RADIUS TYPE") = True Then
                    i += 1
                    If Integer.TryParse(arrFileLines(i).Trim, objCrossSection.radius_type) = False Then objCrossSection.radius_type = 0
                ElseIf arrFileLines(i).Contains("SECTION ID") = True Then
                    i += 1
                    objCrossSection.cross_section_id = arrFileLines(i).Trim
                ElseIf arrFileLines(i).Contains("PROFILE") = True Then
                    ' The profile reader returns the index of the last profile row, so Next
                    ' continues after the profile.
                    i = ReadSection_CrossSection_ProfileData(arrFileLines, i, objCrossSection)
                ElseIf arrFileLines(i).Contains("LEVEL PARAMS") = True Then
                    ' The line after LEVEL PARAMS is skipped as well.
                    i += 1
                    'at this point will be exiting from this function, after this line is current cross-section read completely
                    blnOk = True
                ElseIf arrFileLines(i).Contains("***********") = True Then
                    If blnOk = True Then
                        'if all data necessary for import are read, then add point into collection
                        ListOfM11CrossSections.Add(objCrossSection)
                        'position on the end of the section
                        position = i
                        Exit For
                    End If
                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_CrossSection", ex, "")
        End Try
        Return position

    End Function

    Private Function ReadSection_CrossSection_ProfileData(ByVal arrFileLines() As String, ByVal position As Integer, ByRef cs As cM11CrossSection) As Integer
        Try
            If arrFileLines(position).Contains("PROFILE") = True Then
                Dim intPointsCount As Integer = 0
                Dim arrColumnsSeparators As String() = New String() {" "}
                If Integer.TryParse(arrFileLines(position).Split(arrColumnsSeparators, StringSplitOptions.RemoveEmptyEntries)(1), intPointsCount) = True Then
                    intPointsCount = intPointsCount + position
                    position += 1
                    Dim intPosition As Integer = 0
                    Dim dblNumber As Double = 0.0R
                    Dim strLine As String = String.Empty
                    Dim arrColumns() As String = Nothing

                    'reading all data in section until reach end of the section
                    For i As Integer = position To intPointsCount
                        ' Row columns split by spaces are 0 x, 1 z, 2 r, 3 marker. When they do
                        ' not parse, x and z default to 0 and r to 1.
                        arrColumns = arrFileLines(i).Split(arrColumnsSeparators, StringSplitOptions.RemoveEmptyEntries)
                        'copy to local array
                        'watch variable lines
                        'check if double input is actually number, if not handle CZE region settings
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(0)), dblNumber) = False Then dblNumber = 0.0R
                        cs.profile_x.Add(dblNumber)
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(1)), dblNumber) = False Then dblNumber = 0.0R
                        cs.profile_z.Add(dblNumber)
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(2)), dblNumber) = False Then dblNumber = 1.0R
                        ' The four profile lists grow together, so one index addresses x, z, r and
                        ' marker of the same row.
                        cs.profile_r.Add(dblNumber)

                        ' Markers are reduced to the codes read by
                        ' FillM11CrossSectionPointsIndexes: 1 for the left end, 2 for the center,
                        ' 3 for the right end. Any other text gives 0.
                        Select Case arrColumns(3)
                            Case "<#1>", "<#3>"
                                intPosition = 1
                            Case "<#2>"
                                intPosition = 2
                            Case "<#4>", "<#6>"
                                intPosition = 3
                            Case Else
                                intPosition = 0
                        End Select

                        cs.profile_m.Add(intPosition)

                        ' position moves only on the last row, so a count of 0 returns the line
                        ' after the header.
                        If i = intPointsCount Then
                            position = i
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_CrossSection_ProfileData", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads every [BndItem] block of the boundary file; lines outside those blocks are passed
    ''' over.
    ''' </summary>
    Private Sub OpenBNDFile(ByVal strFile As String)
        Try
            'update status
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_boundaries"))
            'create global list of M11 boundaries
            If ListOfM11Boundaries Is Nothing Then
                ListOfM11Boundaries = New List(Of cM11Boundary)
            Else
                ListOfM11Boundaries.Clear()
            End If

            'get all data from text file into array
            Dim arrFileLines() As String = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            'if file has more than one line
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                'what last line is?
                Dim intLastLine As Integer = arrFileLines.Length - 1
                Dim intProgress As Integer = 0

                'loop over all lines in text file
                For i As Integer = 0 To intLastLine
                    'show progress
                    If CInt(100 * i / (intLastLine + 1)) <> intProgress Then
                        intProgress = CInt(100 * i / (intLastLine + 1))
                        unEdImportMain.unEdService.ProgressValue(intProgress)
                    End If

                    'select which eunction to use
                    If arrFileLines(i).Contains("[BndItem]") = True Then
                        i = ReadSection_Boundary(arrFileLines, i)
                    End If

                Next i
            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:OpenBNDFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one [BndItem] block and adds the boundary at its EndSect. Subsections are consumed by
    ''' their readers, so only the block's own EndSect ends it.
    ''' </summary>
    Private Function ReadSection_Boundary(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            'create new boundary using data from file
            Dim boundary As New cM11Boundary(String.Empty, 0.0R)

            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intPosition As Integer = 0
            Dim intNumber As Integer = 0
            Dim dblNumber As Double = 0.0R
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing

            'reading all data in section until reach end of the section
            position += 1
            For i As Integer = position To intLinesCount

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("DescType =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    'all information about boundary are separated by , and are enclosed in apostrophes
                    arrColumns = arrFileLines(i).Substring(intPosition + 1).Replace("'", "").Split(CChar(","))

                    ' After quotes are removed, the columns are 0 description code, 1 type code, 2
                    ' branch name, 3 chainage. E.g. "0, 1, 'River', 1250" gives description 0,
                    ' type 1, branch "RIVER" and chainage 1250. Codes that do not parse keep the
                    ' constructor value 0.
                    If Integer.TryParse(arrColumns(0), intNumber) = True Then boundary.description = intNumber
                    If Integer.TryParse(arrColumns(1), intNumber) = True Then boundary.type = intNumber
                    ' Uppercased to match the branch keys.
                    boundary.branch_name = arrColumns(2).Trim.ToUpper
                    If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(3)), dblNumber) = True Then boundary.chainage = dblNumber

                ElseIf arrFileLines(i).Contains("[InflowArray]") = True Then
                    ' [InflowArray] is tested before the generic "[" test below.
                    i = ReadSection_BoundaryInflowArray(arrFileLines, i, boundary)

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of SectionBoundary section, add newly created boundary into global collection
                    ListOfM11Boundaries.Add(boundary)
                    'position on the end of the section
                    position = i
                    Exit For

                ElseIf arrFileLines(i).Contains("[") = True Then
                    ' Every other subsection is skipped whole, so its EndSect does not end the
                    ' boundary.
                    i = ReadSection_SectionAsEmpty(arrFileLines, i)

                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_Boundary", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Reads the Inflow line of an [InflowArray] subsection and returns the index of the
    ''' subsection's EndSect. With several Inflow lines, the last one wins.
    ''' </summary>
    Private Function ReadSection_BoundaryInflowArray(ByVal arrFileLines() As String, ByVal position As Integer, ByRef boundary As cM11Boundary) As Integer
        Try
            Dim intLinesCount As Integer = arrFileLines.Length - 1
            Dim intPosition As Integer = 0
            Dim intNumber As Integer = 0
            Dim dblNumber As Double = 0.0R
            Dim strLine As String = String.Empty
            Dim arrColumns() As String = Nothing

            'reading all data in section until reach end of the section
            position += 1
            For i As Integer = position To intLinesCount

                'copy to local array
                'watch variable lines
                If arrFileLines(i).Contains("Inflow =") = True Then
                    intPosition = arrFileLines(i).IndexOf("=")
                    strLine = arrFileLines(i).Substring(intPosition + 1)
                    strLine = strLine.Replace("'", "")
                    'all information about boundary are separated by ,
                    arrColumns = strLine.Split(CChar(","))

                    ' After quotes are removed, the columns are 2 inflow_ts_type, 3 file name with
                    ' "|" removed, 4 constant value, 6 inflow_ts_info. Type 0 reads file and info,
                    ' and any other type reads the constant. If column 2 does not parse, the type
                    ' keeps its value (0 for a new boundary) and the line is read as a file
                    ' reference.
                    If Integer.TryParse(arrColumns(2), intNumber) = True Then boundary.inflow_ts_type = intNumber
                    If boundary.inflow_ts_type = 0 Then
                        strLine = arrColumns(3).Replace("|", "")
                        boundary.inflow_file = strLine.Trim
                        boundary.inflow_ts_info = arrColumns(6).Trim
                    Else
                        'check if double input is actually number, if not handle CZE region settings
                        If Double.TryParse(unEdImportMain.StringToNumber(arrColumns(4)), dblNumber) = True Then boundary.inflow_value = dblNumber
                    End If

                ElseIf arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of InflowArray section
                    'reading of boundary information ends here, leave DescType section using position on the end of the section
                    position = i
                    Exit For

                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_BoundaryInflowArray", ex, "")
        End Try
        Return position

    End Function

    ''' <summary>
    ''' Passes over a section without reading it. It returns the index of the first EndSect after
    ''' the header, without tracking nesting.
    ''' </summary>
    Private Function ReadSection_SectionAsEmpty(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            position += 1
            Dim intLinesCount As Integer = arrFileLines.Length - 1

            For i As Integer = position To intLinesCount
                'searching for end of the section
                'so done nothing with the content
                If arrFileLines(i).Contains("EndSect") = True Then
                    'reached end of current section, section is skipped using position on the end of the section
                    position = i
                    Exit For

                End If

            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:ReadSection_SectionAsEmpty", ex, "")
        End Try
        Return position

    End Function
#End Region

#Region "Data transfer procedures and functions"

    ''' <summary>
    ''' Collects the first and last point name of every branch, each name once, in branch order.
    ''' With no branches, Nothing is returned rather than an empty list.
    ''' </summary>
    Private Function GetListOfPointsToTransferToNodes() As List(Of String)
        Dim list_of_point_names As List(Of String) = Nothing
        Dim intLastIndex As Integer = 0
        Try
            If ListOfM11Branches.Count > 0 Then
                'list of all keys of connection points in global list of points
                list_of_point_names = New List(Of String)
                intLastIndex = 0

                For Each KVP As KeyValuePair(Of String, cM11Branch) In ListOfM11Branches
                    'adding starting and ending point only, 
                    If list_of_point_names.Contains(KVP.Value.list_of_points.Item(0)) = False Then list_of_point_names.Add(KVP.Value.list_of_points.Item(0))
                    intLastIndex = KVP.Value.list_of_points.Count - 1
                    If list_of_point_names.Contains(KVP.Value.list_of_points.Item(intLastIndex)) = False Then list_of_point_names.Add(KVP.Value.list_of_points.Item(intLastIndex))
                Next

            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:GetListOfPointsToTransferToNodes", ex, "")
        End Try
        Return list_of_point_names

    End Function

    ''' <summary>
    ''' Adds one node to the existing "k_uzel" table per name, and every name must be a key of
    ''' ListOfM11Points. The feature index is the position in the list. The feature name is the
    ''' point name, which CreateLines uses to find the node.
    ''' </summary>
    Private Sub CreateNodes(ByRef list_of_point_names As List(Of String))
        Try
            Dim solObject As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_uzel")
            For i As Integer = 0 To list_of_point_names.Count - 1
                'create new empty list of points
                Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
                'add fist point to new list, in general new list should include more tan just only one point as well but for simple UzelObjekt graphic object is enough
                listOfPoints.Add(ListOfM11Points(list_of_point_names.Item(i)).pt)
                Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.POINT, listOfPoints)
                Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject, i, ListOfM11Points(list_of_point_names.Item(i)).name)
                objNewFeature.Style = objNewStyle
                solObject.FeatureAdd(objNewFeature)
                If objNewFeature IsNot Nothing Then
                    Dim newRow As DataRow = objNewFeature.DataRow
                    objNewFeature.SubType = -1
                    'add subtype
                    If ListOfM11Points(list_of_point_names.Item(i)).type = 0 Then
                        newRow("poznamka") = "M11 system type"
                    Else
                        newRow("poznamka") = "M11 user type"
                    End If
                    newRow("staniceni") = ListOfM11Points(list_of_point_names.Item(i)).chainage
                    ' DATUM holds the import time, not a value from the file.
                    newRow("DATUM") = System.DateTime.Now
                End If
            Next i

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateNodes", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Adds a line to "k_usek" for each branch whose first and last points exist as features in
    ''' "k_uzel", so CreateNodes must run first. The connections refer to those nodes by name.
    ''' </summary>
    Private Sub CreateLines()
        Try
            'get target tables
            Dim solObject As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_usek")
            Dim solNodes As sellaTia.TypeLib.IFeatureTable = unEdImportMain.unEdService.Table("k_uzel")
            Dim strUpstrConnNode As String = String.Empty
            Dim strDwnstrConnNode As String = String.Empty
            Dim intFeatureCount As Integer = 0
            For Each kvp As KeyValuePair(Of String, cM11Branch) In ListOfM11Branches
                strUpstrConnNode = kvp.Value.list_of_points.Item(0)
                strDwnstrConnNode = kvp.Value.list_of_points.Item(kvp.Value.list_of_points.Count - 1)
                'create new empty list of points
                Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
                'create lines if connected points are transferred to nodes and nodes are found in new network
                If solNodes.Feature(strUpstrConnNode) IsNot Nothing AndAlso solNodes.Feature(strDwnstrConnNode) IsNot Nothing Then
                    'add all points from M11 branch to line if connected points are transferred to nodes and networks were created
                    For j As Integer = 0 To kvp.Value.list_of_points.Count - 1
                        listOfPoints.Add(New sellaTia.TypeLib.unEdPoint(ListOfM11Points(kvp.Value.list_of_points.Item(j)).pt))
                    Next

                    Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, listOfPoints)
                    Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                    Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject, intFeatureCount, kvp.Value.name)
                    objNewFeature.Style = objNewStyle
                    solObject.FeatureAdd(objNewFeature)

                    If objNewFeature IsNot Nothing Then
                        Dim newRow As DataRow = objNewFeature.DataRow
                        objNewFeature.FromConnection = unEdImportMain.objFactory.GetNewFeatureConnection("k_uzel", strUpstrConnNode)
                        objNewFeature.ToConnection = unEdImportMain.objFactory.GetNewFeatureConnection("k_uzel", strDwnstrConnNode)

                        newRow("DATUM") = System.DateTime.Now
                    End If

                End If

                ' Counted for skipped branches too, so feature indexes follow branch order with
                ' gaps. E.g. branches A, B (no nodes) and C give A index 0 and C index 2.
                intFeatureCount += 1
            Next

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateLines", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates one point feature per entry in ListOfM11Points, with the point name as feature name
    ''' and the enumeration index as feature index.
    ''' </summary>
    Private Sub CreateM11PointsTable()
        Dim solObject As sellaTia.TypeLib.IFeatureTable = Nothing

        Try
            solObject = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Point, "m11_points", True)
            solObject.DataSourceName = "M11"
            solObject.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
            'load default style
            solObject.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)

            'create feature table columns
            'table has M11 point table type which has in points file from M11 standard fields, so don't need to created them, only new added columns relevnat to the project fieldwork 
            'chainage
            Dim column As New DataColumn("chainage", GetType(Double))
            column.Caption = "Chainage"
            solObject.ColumnAdd(column)
            'type
            column = New DataColumn("type", GetType(Integer))
            column.Caption = "Type"
            solObject.ColumnAdd(column)

            Dim featureCount As Integer = 0

            For Each kvp As KeyValuePair(Of String, cM11Point) In ListOfM11Points
                'create new empty list of points
                Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
                listOfPoints.Add(kvp.Value.pt)

                Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.POINT, listOfPoints)
                Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject, featureCount, kvp.Key)
                objNewFeature.Style = objNewStyle
                solObject.FeatureAdd(objNewFeature)

                If objNewFeature IsNot Nothing Then
                    Dim newRow As DataRow = objNewFeature.DataRow
                    newRow("chainage") = kvp.Value.chainage
                    newRow("type") = kvp.Value.type
                End If

                featureCount += 1
            Next

            'add solution object into solution legend and fill list of feature geometry, gid and attributes
            unEdImportMain.unEdService.AddTable(solObject)
            solObject = Nothing

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11PointsTable", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Creates one line feature per branch, through all its points in list order. Every point name
    ''' of every branch must be a key of ListOfM11Points.
    ''' </summary>
    Private Sub CreateM11BrancheTable()
        Dim solObject As sellaTia.TypeLib.IFeatureTable = Nothing

        Try
            solObject = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Edge, "m11_branch", True)
            solObject.DataSourceName = "M11"
            solObject.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
            'load default style
            solObject.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

            'create feature table columns
            'table has M11 branch table type which has in branch file from M11 standard fields, so don't need to created them, only new added columns relevnat to the project fieldwork 
            'topo_id
            Dim column As New DataColumn("topo_id", GetType(String))
            ' ADO.NET rejects a string longer than MaxLength when it is assigned to a row. A
            ' longer topo id or branch name therefore throws, and AddTable is not reached.
            column.MaxLength = 100
            column.Caption = "Topo ID"
            solObject.ColumnAdd(column)
            'upstr_chainage
            column = New DataColumn("upstr_chainage", GetType(Double))
            column.Caption = "Upstream chainage"
            solObject.ColumnAdd(column)
            'dwnstr_chainage
            column = New DataColumn("dwnstr_chainage", GetType(Double))
            column.Caption = "Downstream chainage"
            solObject.ColumnAdd(column)
            'flow_direction
            column = New DataColumn("flow_direction", GetType(Integer))
            column.Caption = "Flow direction"
            solObject.ColumnAdd(column)
            'type
            column = New DataColumn("type", GetType(Integer))
            column.Caption = "Type"
            solObject.ColumnAdd(column)
            'upstr_connection_branch
            column = New DataColumn("upstr_connection_branch", GetType(String))
            column.MaxLength = 100
            column.Caption = "Upstream connection branch"
            solObject.ColumnAdd(column)
            'upstr_connection_chainage
            column = New DataColumn("upstr_connection_chainage", GetType(Double))
            column.Caption = "Upstream connection chainage"
            solObject.ColumnAdd(column)
            'dwnstr_connection_branch
            column = New DataColumn("dwnstr_connection_branch", GetType(String))
            column.MaxLength = 100
            column.Caption = "Downstream connection branch"
            solObject.ColumnAdd(column)
            'dwnstr_connection_chainage
            column = New DataColumn("dwnstr_connection_chainage", GetType(Double))
            column.Caption = "Downstream connection chainage"
            solObject.ColumnAdd(column)

            'fill data from global collection using particular table type
            Dim featureCount As Integer = 0

            For Each kvp As KeyValuePair(Of String, cM11Branch) In ListOfM11Branches
                'create new empty list of points
                Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
                'add all points from M11 branch to line
                For j As Integer = 0 To kvp.Value.list_of_points.Count - 1
                    listOfPoints.Add(New sellaTia.TypeLib.unEdPoint(ListOfM11Points(kvp.Value.list_of_points.Item(j)).pt))
                Next

                Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, listOfPoints)
                Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject, featureCount, kvp.Key)
                objNewFeature.Style = objNewStyle
                solObject.FeatureAdd(objNewFeature)

                If objNewFeature IsNot Nothing Then
                    Dim newRow As DataRow = objNewFeature.DataRow
                    newRow("topo_id") = kvp.Value.topo_id
                    newRow("upstr_chainage") = kvp.Value.upstr_chainage
                    newRow("dwnstr_chainage") = kvp.Value.dwnstr_chainage
                    newRow("flow_direction") = kvp.Value.flow_direction
                    newRow("type") = kvp.Value.type
                    ' Connection columns are only filled when a connection exists. Otherwise they
                    ' stay DBNull instead of showing the -1 defaults.
                    If kvp.Value.upstr_connection_branch.Length > 0 Then
                        newRow("upstr_connection_branch") = kvp.Value.upstr_connection_branch
                        newRow("upstr_connection_chainage") = kvp.Value.upstr_connection_chainage
                    End If
                    If kvp.Value.dwnstr_connection_branch.Length > 0 Then
                        newRow("dwnstr_connection_branch") = kvp.Value.dwnstr_connection_branch
                        newRow("dwnstr_connection_chainage") = kvp.Value.dwnstr_connection_chainage
                    End If
                End If

                featureCount += 1
            Next

            'add solution object into solution legend and fill list of feature geometry, gid and attributes
            unEdImportMain.unEdService.AddTable(solObject)
            solObject = Nothing


        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11BrancheTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates one short line per branch connection whose target branch was read. A junction listed
    ''' on both branches, e.g. A downstream to B and B upstream to A, gives two features.
    ''' </summary>
    Private Sub CreateM11ConnectionsTable()
        Dim solObject As sellaTia.TypeLib.IFeatureTable = Nothing

        Try
            solObject = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Edge, "m11_connection", True)
            solObject.DataSourceName = "M11"
            solObject.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
            'load default style
            solObject.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

            'create feature table columns
            'upstr_branch
            Dim column As New DataColumn("upstr_branch", GetType(String))
            column.MaxLength = 100
            column.Caption = "Upstream branch"
            solObject.ColumnAdd(column)
            'upstr_chainage
            column = New DataColumn("upstr_chainage", GetType(Double))
            column.Caption = "Upstream chainage"
            solObject.ColumnAdd(column)
            'dwnstr_branch
            column = New DataColumn("dwnstr_branch", GetType(String))
            column.MaxLength = 100
            column.Caption = "Downstream branch"
            solObject.ColumnAdd(column)
            'dwnstr_chainage
            column = New DataColumn("dwnstr_chainage", GetType(Double))
            column.Caption = "Downstream chainage"
            solObject.ColumnAdd(column)

            'fill data from global collection using particular table type
            Dim featureCount As Integer = 0
            Dim uBranch As cM11Branch

            For Each kvp As KeyValuePair(Of String, cM11Branch) In ListOfM11Branches
                If kvp.Value.upstr_connection_branch.Length > 0 Then
                    If ListOfM11Branches.ContainsKey(kvp.Value.upstr_connection_branch) = True Then
                        uBranch = ListOfM11Branches(kvp.Value.upstr_connection_branch)
                        Dim objNewFeature As sellaTia.TypeLib.IFeature = CreateFeatureFromM11BranchsUpstrConnection(kvp.Value)
                        If objNewFeature IsNot Nothing Then
                            solObject.FeatureAdd(objNewFeature)
                            Dim newRow As DataRow = objNewFeature.DataRow
                            ' For an upstream connection, the connected branch is upstream and
                            ' this branch downstream, starting at its upstr_chainage.
                            newRow("upstr_branch") = kvp.Value.upstr_connection_branch
                            newRow("upstr_chainage") = kvp.Value.upstr_connection_chainage
                            newRow("dwnstr_branch") = kvp.Key
                            newRow("dwnstr_chainage") = kvp.Value.upstr_chainage
                        End If
                    End If
                End If

                If kvp.Value.dwnstr_connection_branch.Length > 0 Then
                    If ListOfM11Branches.ContainsKey(kvp.Value.dwnstr_connection_branch) = True Then
                        uBranch = ListOfM11Branches(kvp.Value.dwnstr_connection_branch)
                        Dim objNewFeature As sellaTia.TypeLib.IFeature = CreateFeatureFromM11BranchsDownstrConnection(kvp.Value)
                        If objNewFeature IsNot Nothing Then
                            solObject.FeatureAdd(objNewFeature)
                            Dim newRow As DataRow = objNewFeature.DataRow
                            ' For a downstream connection, this branch is upstream, ending at its
                            ' dwnstr_chainage.
                            newRow("upstr_branch") = kvp.Key
                            newRow("upstr_chainage") = kvp.Value.dwnstr_chainage
                            newRow("dwnstr_branch") = kvp.Value.dwnstr_connection_branch
                            newRow("dwnstr_chainage") = kvp.Value.dwnstr_connection_chainage
                        End If
                    End If
                End If

                featureCount += 1
            Next

            'add solution object into solution legend and fill list of feature geometry, gid and attributes
            unEdImportMain.unEdService.AddTable(solObject)
            solObject = Nothing

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11ConnectionsTable", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Draws a line from the place on the connected branch at upstr_connection_chainage to the
    ''' first point of this branch. That place is an existing point with exactly that chainage, or
    ''' else a point interpolated between two branch points. Returns Nothing when neither exists.
    ''' </summary>
    Private Function CreateFeatureFromM11BranchsUpstrConnection(ByVal branch As cM11Branch) As sellaTia.TypeLib.IFeature
        Dim objFeature As sellaTia.TypeLib.IFeature = Nothing
        Try
            Dim intPosition As Integer = 0
            'create new empty list of points
            Dim strPointName As String = String.Empty
            Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
            ' The branch lookups here rely on the ContainsKey check in CreateM11ConnectionsTable.
            strPointName = GetM11PointName(ListOfM11Branches(branch.upstr_connection_branch), branch.upstr_connection_chainage)
            If strPointName.Length > 0 Then
                listOfPoints.Add(ListOfM11Points(strPointName).pt)
            Else
                Dim newPoint As sellaTia.TypeLib.unEdPoint = CreateM11UnEdPointFromBranchesChainage(ListOfM11Branches(branch.upstr_connection_branch), branch.upstr_connection_chainage)
                If newPoint IsNot Nothing Then
                    listOfPoints.Add(newPoint)
                End If
            End If
            If listOfPoints.Count = 1 Then
                listOfPoints.Add(ListOfM11Points(branch.list_of_points.Item(0)).pt)

                Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, listOfPoints)
                Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                objFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject)
                objFeature.Style = objNewStyle
            End If


        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateFeatureFromM11BranchsUpstrConnection", ex, "")
        End Try
        Return objFeature

    End Function

    ''' <summary>
    ''' Draws a line from the last point of this branch to the place on the connected branch at
    ''' dwnstr_connection_chainage, found as in the upstream case. Returns Nothing when that place
    ''' does not exist.
    ''' </summary>
    Private Function CreateFeatureFromM11BranchsDownstrConnection(ByVal branch As cM11Branch) As sellaTia.TypeLib.IFeature
        Dim objFeature As sellaTia.TypeLib.IFeature = Nothing
        Try
            Dim intPosition As Integer = 0
            'create new empty list of points
            Dim strPointName As String = String.Empty
            Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
            listOfPoints.Add(ListOfM11Points(branch.list_of_points.Item(branch.list_of_points.Count - 1)).pt)
            strPointName = GetM11PointName(ListOfM11Branches(branch.dwnstr_connection_branch), branch.dwnstr_connection_chainage)
            If strPointName.Length > 0 Then
                listOfPoints.Add(ListOfM11Points(strPointName).pt)
            Else
                Dim newPoint As sellaTia.TypeLib.unEdPoint = CreateM11UnEdPointFromBranchesChainage(ListOfM11Branches(branch.dwnstr_connection_branch), branch.dwnstr_connection_chainage)
                If newPoint IsNot Nothing Then
                    listOfPoints.Add(newPoint)
                End If
            End If
            If listOfPoints.Count = 2 Then
                Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, listOfPoints)
                Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                objFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject)
                objFeature.Style = objNewStyle
            End If


        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateFeatureFromM11BranchsDownstrConnection", ex, "")
        End Try
        Return objFeature

    End Function

    ''' <summary>
    ''' Builds the cross-section line table. No table is added when there are no cross-sections, and
    ''' a cross-section whose geometry cannot be built gets no feature.
    ''' </summary>
    Private Sub CreateM11CrossSectionsTable()
        Dim solObject As sellaTia.TypeLib.IFeatureTable = Nothing

        Try
            'are there some cross-sections?
            If ListOfM11CrossSections IsNot Nothing AndAlso ListOfM11CrossSections.Count > 0 Then

                solObject = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Edge, "m11_cross_section", True)
                solObject.DataSourceName = "M11"
                solObject.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
                'load default style
                solObject.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                'create feature table columns
                'table has M11 cross_section table type which has in cross_section file from M11 standard fields, so don't need to created them, only new added columns relevnat to the project fieldwork 
                'name
                Dim column As New DataColumn("name", GetType(String))
                column.MaxLength = 100
                column.Caption = "Name"
                solObject.ColumnAdd(column)
                'branch_name
                column = New DataColumn("branch_name", GetType(String))
                column.MaxLength = 100
                column.Caption = "Branch"
                solObject.ColumnAdd(column)
                'chainage
                column = New DataColumn("chainage", GetType(Double))
                column.Caption = "Chainage"
                solObject.ColumnAdd(column)
                'flow_direction
                column = New DataColumn("flow_direction", GetType(Integer))
                column.Caption = "Flow direction"
                solObject.ColumnAdd(column)
                'datum_shift
                column = New DataColumn("datum_shift", GetType(Double))
                column.Caption = "Shift (datum)"
                solObject.ColumnAdd(column)
                'radius_type
                column = New DataColumn("radius_type", GetType(Integer))
                column.Caption = "Radius type"
                solObject.ColumnAdd(column)

                'parse cross-section data to get geometry to create feature geometry
                For i As Integer = 0 To ListOfM11CrossSections.Count - 1
                    Dim listOfPoints As List(Of sellaTia.TypeLib.unEdPoint) = GetM11PointListFromCrossSectionDefinition(ListOfM11CrossSections.Item(i))
                    If listOfPoints IsNot Nothing Then
                        Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, listOfPoints)
                        Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)

                        Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject)
                        objNewFeature.Style = objNewStyle
                        solObject.FeatureAdd(objNewFeature)

                        If objNewFeature IsNot Nothing AndAlso objNewFeature.DataRow IsNot Nothing Then
                            Dim newRow As DataRow = objNewFeature.DataRow
                            newRow("name") = ListOfM11CrossSections.Item(i).cross_section_id
                            newRow("branch_name") = ListOfM11CrossSections.Item(i).branch_name
                            newRow("chainage") = ListOfM11CrossSections.Item(i).chainage
                            newRow("flow_direction") = ListOfM11CrossSections.Item(i).flow_direction
                            newRow("datum_shift") = ListOfM11CrossSections.Item(i).datum
                            newRow("radius_type") = ListOfM11CrossSections.Item(i).radius_type
                        End If

                    End If

                Next

                'add solution object into solution legend and fill list of feature geometry, gid and attributes
                unEdImportMain.unEdService.AddTable(solObject)
                solObject = Nothing

            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11CrossSectionsTable", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the 3D line of a cross-section. A section point is placed on the branch at
    ''' cs.chainage, and left and right end points are set off across the branch by profile
    ''' distances, with the profile rows between them. Returns Nothing when the branch is unknown or
    ''' the end points cannot be placed.
    ''' </summary>
    Private Function GetM11PointListFromCrossSectionDefinition(ByVal cs As cM11CrossSection) As List(Of sellaTia.TypeLib.unEdPoint)
        Dim list_of_m11_points As List(Of sellaTia.TypeLib.unEdPoint) = Nothing
        Try
            'critical mistake in code - e.g. missing branch record in m11 network file, this branch is skipping and next code is not executed on this branch
            If ListOfM11Branches.ContainsKey(cs.branch_name) Then
                'cross-section interpolation point
                Dim cs_pt_int As sellaTia.TypeLib.unEdPoint = Nothing
                'get point name which is on the top of this cross-section
                Dim point_name As String = GetM11PointName(ListOfM11Branches(cs.branch_name), cs.chainage)
                'is it point or just node on the branch?
                If point_name.Length > 0 AndAlso ListOfM11Points.ContainsKey(point_name) Then
                    'just for readability use extra variable
                    cs_pt_int = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(point_name).pt)
                Else
                    'otherwise create new intersection point
                    cs_pt_int = CreateM11UnEdPointFromBranchesChainage(ListOfM11Branches.Item(cs.branch_name), cs.chainage)
                End If
                'detect indexes
                Dim left_index As Integer = 0
                Dim center_index As Integer = 0
                Dim right_index As Integer = 0
                ' Indexes into the profile lists; rows outside left..right are not drawn.
                FillM11CrossSectionPointsIndexes(cs, left_index, center_index, right_index)
                Dim left_pt As sellaTia.TypeLib.unEdPoint = Nothing
                Dim right_pt As sellaTia.TypeLib.unEdPoint = Nothing
                Dim pt_link As sellaTia.TypeLib.unEdPoint = Nothing
                Dim par_dist As Double = 0.0R
                ' Object.Equals on the boxed doubles needs an exact match with the branch's
                ' upstream chainage. The direction comes from the second point of the branch,
                ' which lies after the section point.
                If Object.Equals(cs.chainage, ListOfM11Branches(cs.branch_name).upstr_chainage) Then
                    pt_link = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(1)).pt)
                    ' Offsets are profile distances from the center: center minus left and center
                    ' minus right.
                    par_dist = cs.profile_x.Item(center_index) - cs.profile_x.Item(left_index)
                    left_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                    par_dist = cs.profile_x.Item(center_index) - cs.profile_x.Item(right_index)
                    right_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                ElseIf Object.Equals(cs.chainage, ListOfM11Branches(cs.branch_name).dwnstr_chainage) Then
                    ' At the downstream end the direction comes from the second-last point, which
                    ' lies before the section point. The differences are taken in the opposite
                    ' order to the upstream case.
                    pt_link = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Count - 2)).pt)
                    par_dist = cs.profile_x.Item(left_index) - cs.profile_x.Item(center_index)
                    left_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                    par_dist = cs.profile_x.Item(right_index) - cs.profile_x.Item(center_index)
                    right_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                ElseIf point_name.Length > 0 Then
                    'if point is on the branch - beside top or bottom point used equation for two points under
                    Dim intPointPosition As Integer = ListOfM11Branches.Item(cs.branch_name).list_of_points.IndexOf(point_name)
                    ' At an inner point the cross line follows the mean direction of the incoming
                    ' and outgoing segments. Both neighbours of the matched point are read, at
                    ' index - 1 and + 1.
                    pt_link = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(intPointPosition + 1)).pt)
                    Dim dblSmernice As Double = unEdImportMath.AngleOfLine_Smernice(cs_pt_int, pt_link)
                    pt_link = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(intPointPosition - 1)).pt)
                    Dim dblMinuly As Double = unEdImportMath.AngleOfLine_Smernice(pt_link, cs_pt_int)
                    ' The two angles are averaged in degrees and turned into a slope, and the
                    ' cross line takes its negative reciprocal. E.g. 30 and 50 degrees give tan(40
                    ' degrees) = 0.839 and a cross slope of -1.192. pt_link now holds the previous
                    ' neighbour.
                    Dim smernice As Double = Math.Tan(((dblSmernice + dblMinuly) / 2.0R) / (180.0R / Math.PI))
                    par_dist = cs.profile_x.Item(left_index) - cs.profile_x.Item(center_index)
                    left_pt = unEdImportMath.GetPointOnLineGivenByPointAndSlope(pt_link, cs_pt_int, par_dist, -1 / smernice)
                    par_dist = cs.profile_x.Item(right_index) - cs.profile_x.Item(center_index)
                    right_pt = unEdImportMath.GetPointOnLineGivenByPointAndSlope(pt_link, cs_pt_int, par_dist, -1 / smernice)
                'if cross-section chainage is between start and end chainage of branch, then used equation for points only
                Else
                    ' For a section point between two branch points, the start of the bracketing
                    ' interval gives the direction. If no interval brackets the chainage strictly,
                    ' the end points stay Nothing.
                    For i As Integer = 0 To ListOfM11Branches.Item(cs.branch_name).list_of_points.Count - 2
                        If ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(i)).chainage < cs.chainage AndAlso cs.chainage < ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(i + 1)).chainage Then
                            pt_link = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(ListOfM11Branches.Item(cs.branch_name).list_of_points.Item(i)).pt)
                            par_dist = cs.profile_x.Item(left_index) - cs.profile_x.Item(center_index)
                            left_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                            par_dist = cs.profile_x.Item(right_index) - cs.profile_x.Item(center_index)
                            right_pt = unEdImportMath.GetPointOnPerpendicularLine(pt_link, cs_pt_int, par_dist)
                            Exit For
                        End If
                    Next
                End If

                ' Vertex order is left, left-side rows, center, right-side rows, right, with Z
                ' taken from each row's profile level. E.g. markers at rows 0, 3 and 6 give 7
                ' vertices.
                If left_pt IsNot Nothing AndAlso right_pt IsNot Nothing Then
                    list_of_m11_points = New List(Of sellaTia.TypeLib.unEdPoint)
                    left_pt.Z = cs.profile_z.Item(left_index)
                    list_of_m11_points.Add(left_pt)
                    If center_index - left_index > 1 Then
                        For i As Integer = left_index + 1 To center_index - 1
                            ' Left-side rows are placed along the segment from the left end to the
                            ' center, at their x distance from the left end row.
                            par_dist = cs.profile_x.Item(i) - cs.profile_x.Item(left_index)
                            Dim pt As sellaTia.TypeLib.unEdPoint = unEdImportMath.GetPointOnLineSegmentByDistance(left_pt, cs_pt_int, par_dist)
                            pt.Z = cs.profile_z.Item(i)
                            list_of_m11_points.Add(pt)
                        Next
                    End If
                    cs_pt_int.Z = cs.profile_z.Item(center_index)
                    list_of_m11_points.Add(cs_pt_int)
                    If right_index - center_index > 1 Then
                        For i As Integer = center_index + 1 To right_index - 1
                            ' Right-side rows are measured from the center row.
                            par_dist = cs.profile_x.Item(i) - cs.profile_x.Item(center_index)
                            Dim pt As sellaTia.TypeLib.unEdPoint = unEdImportMath.GetPointOnLineSegmentByDistance(cs_pt_int, right_pt, par_dist)
                            pt.Z = cs.profile_z.Item(i)
                            list_of_m11_points.Add(pt)
                        Next
                    End If
                    right_pt.Z = cs.profile_z.Item(right_index)
                    list_of_m11_points.Add(right_pt)
                End If

            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:GetM11PointListFromCrossSectionDefinition", ex, "")
        End Try
        Return list_of_m11_points

    End Function

    ''' <summary>
    ''' Picks the first row carrying each marker. Without a left marker the first row is used, and
    ''' without a right marker the last. The center fallback is computed from those two, so it has
    ''' to come last. Convert.ToInt32 rounds half to even: rows 0 and 5 give 2, rows 0 and 7 give 4.
    ''' </summary>
    Private Sub FillM11CrossSectionPointsIndexes(ByVal cs As cM11CrossSection, ByRef left_index As Integer, ByRef center_index As Integer, ByRef right_index As Integer)
        Try
            Dim intPosition As Integer = cs.profile_m.IndexOf(1)
            If intPosition <> -1 Then
                left_index = intPosition
            Else
                left_index = 0
            End If
            intPosition = cs.profile_m.IndexOf(3)
            If intPosition <> -1 Then
                right_index = intPosition
            Else
                right_index = cs.profile_x.Count - 1
            End If
            intPosition = cs.profile_m.IndexOf(2)
            If intPosition <> -1 Then
                center_index = intPosition
            Else
                center_index = Convert.ToInt32((right_index + left_index) / 2.0R)
            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:FillM11CrossSectionPointsIndexes", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Creates one point feature per boundary whose branch is known. Boundaries on other branch
    ''' names are left out.
    ''' </summary>
    Private Sub CreateM11BoundariesTable()
        Dim solObject As sellaTia.TypeLib.IFeatureTable = Nothing

        Try
            'are there some boundaries?
            If ListOfM11Boundaries IsNot Nothing AndAlso ListOfM11Boundaries.Count > 0 Then

                solObject = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Point, "m11_boundary", True)
                solObject.DataSourceName = "M11"
                solObject.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
                'load default style
                solObject.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)

                'create feature table columns
                'branch_name
                Dim column As New DataColumn("branch_name", GetType(String))
                column.MaxLength = 100
                column.Caption = "Branch"
                solObject.ColumnAdd(column)
                'chainage
                column = New DataColumn("chainage", GetType(Double))
                column.Caption = "Chainage"
                solObject.ColumnAdd(column)
                'bound_description
                column = New DataColumn("bound_description", GetType(String))
                column.MaxLength = 100
                column.Caption = "Boundary description"
                solObject.ColumnAdd(column)
                'bound_type
                column = New DataColumn("bound_type", GetType(String))
                column.MaxLength = 100
                column.Caption = "Boundary Type"
                solObject.ColumnAdd(column)
                'inflow_ts_type
                column = New DataColumn("inflow_ts_type", GetType(String))
                column.MaxLength = 100
                column.Caption = "Inflow TS type"
                solObject.ColumnAdd(column)
                'inflow_file
                column = New DataColumn("inflow_file", GetType(String))
                column.MaxLength = 100
                column.Caption = "Inflow file"
                solObject.ColumnAdd(column)
                'inflow_value
                column = New DataColumn("inflow_value", GetType(Double))
                column.Caption = "Inflow value"
                solObject.ColumnAdd(column)
                'inflow_ts_info
                column = New DataColumn("inflow_ts_info", GetType(String))
                column.MaxLength = 100
                column.Caption = "Inflow TS info"
                solObject.ColumnAdd(column)

                'parse boundaries data to get geometry to create feature geometry
                Dim name As String = String.Empty
                For i As Integer = 0 To ListOfM11Boundaries.Count - 1
                    'is branch reference to boundary point in branches list?
                    If ListOfM11Branches.ContainsKey(ListOfM11Boundaries.Item(i).branch_name) = True Then
                        Dim listOfPoints As New List(Of sellaTia.TypeLib.unEdPoint)
                        'check if defined bound chainage is identical to existing point on the branch
                        name = GetM11PointName(ListOfM11Branches(ListOfM11Boundaries.Item(i).branch_name), ListOfM11Boundaries.Item(i).chainage)
                        If name.Length > 0 Then
                            'add point from collection
                            listOfPoints.Add(ListOfM11Points(name).pt)
                        Else
                            'if defined bound chainage is not identical to any point on the branch then defined bound point has to be on the branch line, in this case new point will be created
                            Dim newPoint As sellaTia.TypeLib.unEdPoint = CreateM11UnEdPointFromBranchesChainage(ListOfM11Branches(ListOfM11Boundaries.Item(i).branch_name), ListOfM11Boundaries.Item(i).chainage)
                            If newPoint IsNot Nothing Then
                                listOfPoints.Add(newPoint)
                            End If
                        End If
                        'create boundary feature?
                        If listOfPoints.Count = 1 Then
                            Dim objNewGraphicObject As sellaTia.TypeLib.IGraphicObject = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.POINT, listOfPoints)
                            Dim objNewStyle As sellaTia.TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)

                            Dim objNewFeature As sellaTia.TypeLib.IFeature = unEdImportMain.objFactory.GetNewFeature(objNewGraphicObject)
                            objNewFeature.Style = objNewStyle
                            solObject.FeatureAdd(objNewFeature)

                            If objNewFeature IsNot Nothing AndAlso objNewFeature.DataRow IsNot Nothing Then
                                Dim newRow As DataRow = objNewFeature.DataRow
                                newRow("branch_name") = ListOfM11Boundaries.Item(i).branch_name
                                newRow("chainage") = ListOfM11Boundaries.Item(i).chainage

                                ' Codes are turned into text labels, and a code not listed leaves
                                ' the column DBNull. Description 5 sets no type label.
                                If ListOfM11Boundaries.Item(i).description = 0 Then
                                    newRow("bound_description") = "open"
                                    Select Case ListOfM11Boundaries.Item(i).type
                                        Case 0
                                            newRow("bound_type") = "bottom level"
                                        Case 1
                                            newRow("bound_type") = "inflow"
                                        Case 2
                                            newRow("bound_type") = "Q-h"
                                        Case 3
                                            newRow("bound_type") = "sediment supply"
                                        Case 4
                                            newRow("bound_type") = "sediment transport"
                                        Case 5
                                            newRow("bound_type") = "water level"
                                    End Select
                                ElseIf ListOfM11Boundaries.Item(i).description = 1 Then
                                    newRow("bound_description") = "point source"
                                    Select Case ListOfM11Boundaries.Item(i).type
                                        Case 0
                                            newRow("bound_type") = "inflow"
                                        Case 1
                                            newRow("bound_type") = "sediment transport"
                                    End Select
                                ElseIf ListOfM11Boundaries.Item(i).description = 2 Then
                                    newRow("bound_description") = "distributed source"
                                    Select Case ListOfM11Boundaries.Item(i).type
                                        Case 0
                                            newRow("bound_type") = "evaporation"
                                        Case 1
                                            newRow("bound_type") = "heat balance"
                                        Case 2
                                            newRow("bound_type") = "inflow"
                                        Case 3
                                            newRow("bound_type") = "rainfall"
                                        Case 4
                                            newRow("bound_type") = "resistance factor"
                                        Case 5
                                            newRow("bound_type") = "wind field"
                                    End Select
                                ElseIf ListOfM11Boundaries.Item(i).description = 3 Then
                                    newRow("bound_description") = "global"
                                    Select Case ListOfM11Boundaries.Item(i).type
                                        Case 0
                                            newRow("bound_type") = "EU functions"
                                        Case 1
                                            newRow("bound_type") = "evaporation"
                                        Case 2
                                            newRow("bound_type") = "heat balance"
                                        Case 3
                                            newRow("bound_type") = "rainfall"
                                        Case 4
                                            newRow("bound_type") = "resistance factor"
                                        Case 5
                                            newRow("bound_type") = "wind field"
                                        Case 6
                                            newRow("bound_type") = "groundwater head"
                                    End Select
                                ElseIf ListOfM11Boundaries.Item(i).description = 4 Then
                                    newRow("bound_description") = "structures"
                                    Select Case ListOfM11Boundaries.Item(i).type
                                        Case 0
                                            newRow("bound_type") = "dam"
                                        Case 1
                                            newRow("bound_type") = "dambreak"
                                        Case 2
                                            newRow("bound_type") = "regulating structure"
                                        Case 3
                                            newRow("bound_type") = "NWS DAMBRK piping"
                                    End Select
                                ElseIf ListOfM11Boundaries.Item(i).description = 5 Then
                                    newRow("bound_description") = "closed"
                                End If

                                ' inflow_ts_type 0 means a series file. Any other value means a
                                ' constant, stored with the text "constant" and inflow_value.
                                If ListOfM11Boundaries.Item(i).inflow_ts_type = 0 Then
                                    newRow("inflow_ts_type") = "TS file"
                                    newRow("inflow_file") = ListOfM11Boundaries.Item(i).inflow_file
                                    newRow("inflow_ts_info") = ListOfM11Boundaries.Item(i).inflow_ts_info
                                Else
                                    newRow("inflow_ts_type") = "constant"
                                    newRow("inflow_value") = ListOfM11Boundaries.Item(i).inflow_value
                                End If

                            End If

                        End If

                    End If

                Next

                'add solution object into solution legend and fill list of feature geometry, gid and attributes
                unEdImportMain.unEdService.AddTable(solObject)
                solObject = Nothing

            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11BoundariesTable", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first point of the branch whose chainage equals the given value exactly, or else
    ''' an empty string. There is no tolerance, so 100.0 does not match 100.0000001.
    ''' </summary>
    Private Function GetM11PointName(ByVal branch As cM11Branch, ByVal chainage As Double) As String
        Dim point_name As String = String.Empty
        Try
            'detection if chainage corresponded to point chainage or if it must be reated and new point created
            For i As Integer = 0 To branch.list_of_points.Count - 1
                'if chainage corresponded to some point chainage
                If Object.Equals(ListOfM11Points.Item(branch.list_of_points.Item(i)).chainage, chainage) = True Then
                    'there is point with eqial chainainge, not just node on the branch
                    point_name = branch.list_of_points.Item(i)
                    Exit For
                End If
            Next

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:GetM11PointName", ex, "")
        End Try
        Return point_name

    End Function

    ''' <summary>
    ''' Interpolates a point, with Z 0, at a chainage strictly between two consecutive branch
    ''' points. Returns Nothing when the chainage equals a point chainage or lies outside, so
    ''' callers try GetM11PointName first. Point chainages must ascend along list_of_points for an
    ''' interval to be found.
    ''' </summary>
    Private Function CreateM11UnEdPointFromBranchesChainage(ByVal branch As cM11Branch, ByVal chainage As Double) As sellaTia.TypeLib.unEdPoint
        Dim pt As sellaTia.TypeLib.unEdPoint = Nothing
        Dim dx As Double = 0.0R
        Dim dy As Double = 0.0R
        Dim dist As Double = 0.0R
        Dim odv_dx As Double = 0.0R
        Dim odv_dy As Double = 0.0R

        Try
            'detection if chainage corresponded to point chainage or if it must be reated and new point created
            For i As Integer = 0 To branch.list_of_points.Count - 2
                'check if chainage is between two points
                If ListOfM11Points.Item(branch.list_of_points.Item(i)).chainage < chainage AndAlso chainage < ListOfM11Points.Item(branch.list_of_points.Item(i + 1)).chainage Then
                    'chainages between two points
                    dx = ListOfM11Points.Item(branch.list_of_points.Item(i + 1)).chainage - ListOfM11Points.Item(branch.list_of_points.Item(i)).chainage
                    'length between two points
                    dist = unEdImportMath.PointToPointDistance(ListOfM11Points.Item(branch.list_of_points.Item(i)).pt, ListOfM11Points.Item(branch.list_of_points.Item(i + 1)).pt)
                    'i do not want to calculate chainage of point betwen two adjacent points, i want to calculate distance of new point from start poitn
                    odv_dx = chainage - ListOfM11Points.Item(branch.list_of_points.Item(i)).chainage
                    'relation between distance and chainage
                    odv_dy = odv_dx / dx * dist
                    'dx and dy of the end point of the line segment, this end point is in zero position
                    dx = ListOfM11Points.Item(branch.list_of_points.Item(i + 1)).pt.X - ListOfM11Points.Item(branch.list_of_points.Item(i)).pt.X
                    ' Worked example: A at chainage 100 and (0, 0), B at chainage 200 and (30,
                    ' 40), chainage 150. Then dx is 100, dist 50, odv_dx 50, and odv_dy = 50 / 100
                    ' * 50 = 25 along the segment. 25 * 30 / 50 = 15 and 25 * 40 / 50 = 20 give
                    ' (15, 20). Chainage is scaled to the drawn length, so it need not equal the
                    ' geometric distance.
                    dy = ListOfM11Points.Item(branch.list_of_points.Item(i + 1)).pt.Y - ListOfM11Points.Item(branch.list_of_points.Item(i)).pt.Y
                    'ratios between distance_SS and dist_X, and distance_SS and dist_Y, 
                    odv_dx = odv_dy * (dx / dist)
                    odv_dy = odv_dy * (dy / dist)
                    'don't forget to add absolute x and y (absolute x and y are stored in starting point of line segment for current row)
                    'create new point
                    pt = New sellaTia.TypeLib.unEdPoint(ListOfM11Points.Item(branch.list_of_points.Item(i)).pt.X + odv_dx, ListOfM11Points.Item(branch.list_of_points.Item(i)).pt.Y + odv_dy, 0.0R)
                    Exit For
                End If
            Next


        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportMIKE11:CreateM11UnEdPointFromBranchesChainage", ex, "")
        End Try
        Return pt

    End Function

#End Region

End Module
