' Builds an XML longitudinal-profile document for an ordered chain of sewer sections, saves it as
' an .sxml file and can open it with the application the system associates with that extension.
' SaveAndOpenLongProfFile is the entry point: it writes a fixed design_settings block, then makes
' several passes over the same section list to add manholes, merged material runs, crossings and
' side inflows to one topology element. Each pass recomputes the cumulative stationing from the
' same rounded section lengths. An import_result block of flows and water levels is added only
' when the first section's data table has the needed columns. Each builder catches and logs its
' own exceptions through GlobalWriteError and keeps what it had built, so one bad feature gives an
' incomplete element instead of stopping the export.
Imports System.Xml
Imports System.Math
Imports sellaTia.TypeLib

Module sellaTiaObvebexSXML
#Region "Export of Sewer calculation to SXML file and open it in Hydraulic Calculation."

    ''' <summary>
    ''' The procedure saves the *.sxml file. 
    ''' And if the appropriate command is given, the procedure opens the file
    ''' in the application associated with it.
    ''' </summary>
    ''' <param name="ListOfUsek">The list of sewer profiles for export.</param>
    ''' <param name="strName">The name of the saved file.</param>
    ''' <param name="strSelectedDirectory">The name of the selected directory, where the file will be saved.</param>
    ''' <param name="OpenAfterSaving">If there is the command for opening the file after saving.</param>
    Public Sub SaveAndOpenLongProfFile(ByVal ListOfUsek As List(Of IFeature),
                                       ByVal strName As String,
                                       Optional ByVal strSelectedDirectory As String = "",
                                       Optional ByVal OpenAfterSaving As Boolean = True)


        ' The work runs in a fixed order: settings first, then five passes over ListOfUsek. Each
        ' pass starts position at 0 and adds the same rounded section lengths, so a node,
        ' material, crossing or inflow at the same place gets the same stationing in every pass,
        ' as long as the length rules stay identical. The first node written is the downstream
        ' node of ListOfUsek(0), and each further node is the upstream node of the next section,
        ' so the chain is laid out from its downstream end upward. An empty list fails at
        ' ListOfUsek(0) after the topology is built; the error is only logged and no file is
        ' saved.
        Try
            ' The directory is reassigned from CheckDirectoryExists, so the path built below uses
            ' whatever that helper returns for the given or empty argument, not the raw parameter.
            strSelectedDirectory = sellaTiaObvebexMain.CheckDirectoryExists(strSelectedDirectory)

            Dim strPlotFileName As String
            ' The extension is appended here, so strName must be passed without one; for example,
            ' a name A1 becomes A1.sxml inside the returned directory.
            strPlotFileName = My.Computer.FileSystem.CombinePath(strSelectedDirectory, strName & ".sxml")
            If strPlotFileName.Length > 0 Then
                ' An existing file of the same name is deleted before anything is built. If a
                ' later step throws, the old export is gone and no new one is written in its
                ' place.
                If My.Computer.FileSystem.FileExists(strPlotFileName) = True Then
                    My.Computer.FileSystem.DeleteFile(strPlotFileName)
                End If

                Dim xmlDoc As New XmlDocument
                Dim xmlDecDeclar As XmlDeclaration
                xmlDecDeclar = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
                ' The declaration is created with an empty encoding and then given the header name
                ' of the system default encoding. XmlDocument.Save writes the file in the encoding
                ' named by the declaration, so the accented label texts below are stored in that
                ' code page.
                xmlDecDeclar.Encoding = System.Text.Encoding.Default.HeaderName
                xmlDoc.AppendChild(xmlDecDeclar)

                Dim root As XmlElement
                ' sewer is the document element; design_settings, topology and, when the columns
                ' allow, import_result are appended to it in that order.
                root = xmlDoc.CreateElement("sewer")
                xmlDoc.AppendChild(root)

                Dim mainElement As XmlElement
                Dim element As XmlElement
                ' The bare file name, without extension, is passed as the title text that is fed
                ' into the LongProfTitle format.
                mainElement = CreateEnvironmentSettingsElement(xmlDoc, strName)
                root.AppendChild(mainElement)

                ' mainElement is reused from here on as the topology element. Each of the four
                ' passes below appends to it, and it is attached to root only after the last of
                ' them.
                mainElement = xmlDoc.CreateElement("topology")

                element = CreateTopologyNavigationElement(xmlDoc)
                mainElement.AppendChild(element)

                Dim ushape As IFeature

                ' counter is the node index handed to the builders as pozice. They read
                ' ListOfUsek(pozice - 1) as the downstream-side section and ListOfUsek(pozice) as
                ' the upstream-side one, so counter has to equal i + 1 once the upstream node of
                ' section i has been written. It advances only when a node is found.
                Dim counter As Integer = 0
                ' position is the running stationing along the chain, starting at 0 at the
                ' downstream node of the first section.
                Dim position As Double = 0
                Dim lenght As Double = 0

                For i As Integer = 0 To ListOfUsek.Count - 1
                    ' Only the first section contributes its downstream node, at stationing 0.
                    ' Every section then contributes its upstream node, so n sections give at most
                    ' n + 1 nodes.
                    If i = 0 Then
                        ushape = GetPipeDownstreamNode(ListOfUsek(i))
                        If ushape IsNot Nothing Then
                            ' Nodes with SubType 199 are written by FictiveManholeSolution as a
                            ' terrain point plus side inflows, not as a manhole element; both
                            ' routes use up one counter value.
                            If ushape.SubType = 199 Then
                                FictiveManholeSolution(xmlDoc, mainElement, counter, position, ushape, ListOfUsek)
                            Else
                                element = CreateTopologyManholeElement(xmlDoc, counter, position, ushape, ListOfUsek)
                                mainElement.AppendChild(element)
                            End If
                            counter = counter + 1
                        End If
                    End If

                    ' The section's length is added to position only inside this branch, that is,
                    ' only when the section's upstream node is found.
                    ushape = GetPipeUpstreamNode(ListOfUsek(i))
                    If ushape IsNot Nothing Then

                        ' This length rule is shared by all the passes: k_usek sections use
                        ' GetPipeLength, and sections from any other table use the length of their
                        ' drawn polyline.
                        If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                            lenght = GetPipeLength(ListOfUsek(i), False)
                        Else
                            lenght = LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
                        End If
                        ' Integer.MaxValue is the no-value marker the getters return. A missing
                        ' length is replaced by 10 so the stationing still advances. The length is
                        ' then rounded to 2 decimals, for example 12.346 becomes 12.35. It is
                        ' added before the upstream node is written, so that node sits at the far
                        ' end of its section.
                        If lenght = Integer.MaxValue Then
                            lenght = 10
                        End If
                        lenght = Math.Round(lenght, 2)
                        position = position + lenght

                        If ushape.SubType = 199 Then
                            FictiveManholeSolution(xmlDoc, mainElement, counter, position, ushape, ListOfUsek)
                        Else
                            element = CreateTopologyManholeElement(xmlDoc, counter, position, ushape, ListOfUsek)
                            mainElement.AppendChild(element)
                        End If
                        counter = counter + 1
                    End If
                Next

                ' In the material pass, a material element is written at the upstream end of
                ' section i unless the next section is also a k_usek with the same profile type,
                ' profile name and material. A run of equal pipes therefore becomes one element
                ' carrying the ID of its last section. For example, lengths 10 (A), 5 (B, same as
                ' A) and 7 (C, different) give elements for B at 15 and C at 22.
                position = 0
                Dim check As Boolean = False

                For i As Integer = 0 To ListOfUsek.Count - 1

                    If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                        lenght = GetPipeLength(ListOfUsek(i), False)

                        ' The last section, and any section followed by a non-k_usek one, always
                        ' closes its run.
                        If i < ListOfUsek.Count - 1 Then
                            If String.Equals(ListOfUsek(i + 1).Parent.Name, "k_usek") = True Then
                                check = IsTheSameMaterialType(ListOfUsek(i), ListOfUsek(i + 1))
                            Else
                                check = False
                            End If
                        Else
                            check = False
                        End If
                    Else
                        ' Non-k_usek sections never merge with a neighbour, so each one gets its
                        ' own material element.
                        lenght = LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
                        check = False
                    End If

                    If lenght = Integer.MaxValue Then
                        lenght = 10
                    End If
                    lenght = Math.Round(lenght, 2)

                    position = position + lenght

                    If check = False Then
                        element = CreateTopologyMaterialElement(xmlDoc, i, position, ListOfUsek)
                        mainElement.AppendChild(element)
                    End If
                Next

                ' In the crossing pass, counter restarts at 1 and becomes the id of each
                ' object_crossing across the whole chain. For example, two crossings on section 0
                ' and one on section 2 get ids 1, 2 and 3. Each crossing receives the stationing
                ' of its section's upstream end, and CreateTopologyCrossingElement subtracts the
                ' crossing's own distance from it.
                position = 0
                counter = 1
                Dim arrCrrPts As List(Of Integer) = Nothing
                For i As Integer = 0 To ListOfUsek.Count - 1
                    If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                        lenght = GetPipeLength(ListOfUsek(i), False)
                    Else
                        lenght = LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
                    End If

                    If lenght = Integer.MaxValue Then
                        lenght = 10
                    End If
                    lenght = Math.Round(lenght, 2)

                    position = position + lenght
                    ' The returned values are indexes into
                    ' sellaTiaObvebexMain.ListOfCrossingPoints, the list
                    ' CreateTopologyCrossingElement reads them from.
                    arrCrrPts = sellaTiaObvebexMain.GetIndexesOfCrossingPointsOnLine(ListOfUsek(i))
                    ' A Nothing or empty index list leaves counter unchanged, so crossing ids stay
                    ' consecutive over the sections that have crossings.
                    If arrCrrPts IsNot Nothing AndAlso arrCrrPts.Count > 0 Then
                        For j As Integer = 0 To arrCrrPts.Count - 1
                            element = CreateTopologyCrossingElement(xmlDoc, counter, position, arrCrrPts(j))
                            mainElement.AppendChild(element)
                            counter = counter + 1
                        Next
                    End If
                Next

                ' In the side-inflow pass, position is advanced only after a section is processed,
                ' because each inflow is placed relative to the section's downstream stationing.
                position = 0
                Dim in_right_side As Boolean = True
                Dim list_of_house_connections As List(Of IFeature) = Nothing
                Dim list_of_pipes_leading_in As List(Of IFeature) = Nothing

                For i As Integer = 0 To ListOfUsek.Count - 1
                    If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                        lenght = GetPipeLength(ListOfUsek(i), False)
                    Else
                        lenght = LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
                    End If

                    If lenght = Integer.MaxValue Then
                        lenght = 10
                    End If
                    lenght = Math.Round(lenght, 2)

                    ' This finds the k_uzel nodes with SUB_TYPE 199 whose TO_FEATURE_ID is this
                    ' section's ID. The ID is placed between single quotes inside the filter text.
                    list_of_house_connections = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures(String.Format("TO_FEATURE_ID='{0}' AND SUB_TYPE=199", ListOfUsek(i).sellaTiaID))
                    If list_of_house_connections IsNot Nothing AndAlso list_of_house_connections.Count > 0 Then
                        For u As Integer = 0 To list_of_house_connections.Count - 1
                            list_of_pipes_leading_in = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(list_of_house_connections(u))
                            ' An inflow is written only when exactly one pipe leads into the node;
                            ' nodes with no pipe or several pipes are skipped.
                            If (list_of_pipes_leading_in IsNot Nothing AndAlso list_of_pipes_leading_in.Count = 1) Then
                                ' The side comes from DirectionOfPointFromLineSegment, testing the
                                ' incoming pipe's first vertex against the line from the section's
                                ' first vertex to its last. Only a result of 1 counts as the right
                                ' side; any other value counts as the left.
                                If (sellaTiaObvebexMath.DirectionOfPointFromLineSegment(ListOfUsek(i).GraphicObject.Vertexes(0), ListOfUsek(i).GraphicObject.Vertexes(ListOfUsek(i).GraphicObject.Vertexes.Count - 1), list_of_pipes_leading_in(0).GraphicObject.Vertexes(0)) = 1) Then
                                    in_right_side = True
                                Else
                                    in_right_side = False
                                End If
                                ' Stationing is the section's start plus FeatureAddress read as a
                                ' percentage of its length. For example, start 12.35, length 8 and
                                ' address 25 give 12.35 + 2 = 14.35. The Boolean argument selects
                                ' the overload that takes the side directly.
                                element = CreateTopologySewerInnerPieceElement(xmlDoc, position + lenght * list_of_house_connections(u).ToConnection.FeatureAddress / 100.0, list_of_pipes_leading_in(0), in_right_side)
                                mainElement.AppendChild(element)
                            End If
                        Next
                    End If

                    position = position + lenght
                Next

                ' The topology element is attached only now, after all four passes have appended
                ' to it.
                root.AppendChild(mainElement)

                ' Column presence is judged only from the DataTable behind the first section's
                ' row. import_result is written when that table has qkap and at least one of qmax
                ' or qskut.
                Dim dt As DataTable = ListOfUsek(0).DataRow.Table

                If dt.Columns.Contains("qkap") = True Then
                    If dt.Columns.Contains("qmax") = True OrElse dt.Columns.Contains("qskut") = True Then
                        mainElement = xmlDoc.CreateElement("import_result")
                        position = 0
                        For i As Integer = 0 To ListOfUsek.Count - 1
                            ' For a k_usek first section, a result node at stationing 0 is written
                            ' first. At stationing 0 the builder reads that section's downstream
                            ' water levels.
                            If i = 0 Then
                                If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                                    element = CreateImportResultNodeElement(xmlDoc, i, position, ListOfUsek)
                                    mainElement.AppendChild(element)
                                End If
                            End If

                            If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                                lenght = GetPipeLength(ListOfUsek(i), False)
                            Else
                                lenght = LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
                            End If

                            If lenght = Integer.MaxValue Then
                                lenght = 10
                            End If

                            lenght = Math.Round(lenght, 2)
                            position = position + lenght

                            ' A k_usek section gets a node at its upstream end. A non-k_usek
                            ' section followed by a k_usek one instead gets a node built from that
                            ' next section with stationing 0, so the builder takes the next pipe's
                            ' downstream levels. The stationing child is then overwritten with the
                            ' real position. Other non-k_usek sections get no node.
                            If String.Equals(ListOfUsek(i).Parent.Name, "k_usek") = True Then
                                element = CreateImportResultNodeElement(xmlDoc, i, position, ListOfUsek)
                                mainElement.AppendChild(element)
                            ElseIf i < ListOfUsek.Count - 1 Then
                                If String.Equals(ListOfUsek(i + 1).Parent.Name, "k_usek") = True Then
                                    element = CreateImportResultNodeElement(xmlDoc, i + 1, 0, ListOfUsek)
                                    ' The loop stops at the first child named stationing, which
                                    ' CreateImportResultNodeElement writes before all its other
                                    ' children.
                                    For j As Integer = 0 To element.ChildNodes.Count - 1
                                        If String.Equals(element.ChildNodes(j).Name, "stationing") = True Then
                                            element.ChildNodes(j).InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(position)
                                            Exit For
                                        End If
                                    Next
                                    mainElement.AppendChild(element)
                                End If
                            End If
                        Next

                        root.AppendChild(mainElement)
                    End If
                End If

                ' The file is saved to the path built above. It is opened only if it exists
                ' afterwards and OpenAfterSaving is True.
                xmlDoc.Save(strPlotFileName)

                If My.Computer.FileSystem.FileExists(strPlotFileName) = True Then
                    If OpenAfterSaving = True Then
                        ' Process.Start with a document path hands it to the application the
                        ' system associates with the .sxml extension.
                        System.Diagnostics.Process.Start(strPlotFileName)
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any exception in the whole export is logged and swallowed. The caller gets no return
            ' value or exception, and the file may be missing.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:SaveAndOpenLongProfFile", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds design_settings from the calculation method, the frame, the stamp, fixed drawing
    ''' values and the label bands. The helper subs append those bands straight into mainElement.
    ''' The child order here is the order written to the file. If anything throws, the error is
    ''' logged, and the partly filled element is still returned and appended by the caller.
    ''' </summary>
    Private Function CreateEnvironmentSettingsElement(ByVal xmlDoc As XmlDocument, ByVal strTitle As String) As XmlElement

        Dim mainElement As XmlElement = xmlDoc.CreateElement("design_settings")

        Try
            Dim element As XmlElement

            element = xmlDoc.CreateElement("comp_author")
            ' The method text follows HydraulicCalculationAuthor: CHEZY gives Manning, while STOKA
            ' and any other value give Colebrook.
            Select Case sellaTiaObvebexMain.HydraulicCalculationAuthor
                Case CalculationAuthor.STOKA
                    element.InnerText = "Colebrook"
                Case CalculationAuthor.CHEZY
                    element.InnerText = "Manning"
                Case Else
                    element.InnerText = "Colebrook"
            End Select
            mainElement.AppendChild(element)

            element = CreateEnvironmentSettingsFrameElement(xmlDoc)
            mainElement.AppendChild(element)

            element = CreateEnvironmentSettingsStampElement(xmlDoc)
            mainElement.AppendChild(element)

            ' arrmarks is switched on with a constant distance; no exported data affects it.
            element = xmlDoc.CreateElement("arrmarks")
            Dim elSubEl As XmlElement
            elSubEl = xmlDoc.CreateElement("on")
            elSubEl.InnerText = "1"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("distance")
            elSubEl.InnerText = "2100"
            element.AppendChild(elSubEl)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("font")
            ' The font name is copied from LongProfFont as it is.
            element.InnerText = sellaTiaObvebexMain.LongProfFont
            mainElement.AppendChild(element)

            CreateEnvironmentSettingsUpperTableElement(xmlDoc, mainElement)

            CreateEnvironmentSettingsManholeElement(xmlDoc, mainElement)

            element = xmlDoc.CreateElement("title")
            elSubEl = xmlDoc.CreateElement("on")
            elSubEl.InnerText = "1"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("labelt")
            ' LongProfTitle is used as a composite format string with strTitle as {0}. A format
            ' without {0} drops the name. Unmatched braces make String.Format throw; the catch
            ' then leaves design_settings without the title and every child after it.
            elSubEl.InnerText = String.Format(sellaTiaObvebexMain.LongProfTitle, strTitle)
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("label_height")
            elSubEl.InnerText = "60"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("description_height")
            elSubEl.InnerText = "30"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("start")
            elSubEl.InnerText = "1760"
            element.AppendChild(elSubEl)
            mainElement.AppendChild(element)

            CreateEnvironmentSettingsMiddleLabelsElement(xmlDoc, mainElement)

            CreateEnvironmentSettingsAxDescriptionElement(xmlDoc, mainElement)

            CreateEnvironmentSettingsLowerTableElement(xmlDoc, mainElement)

            element = xmlDoc.CreateElement("displ_elevations")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("displ_level")
            element.InnerText = "0"
            mainElement.AppendChild(element)

            ' The colour, line thickness and display settings that follow are constants, and
            ' nothing in the exported features changes them.
            element = xmlDoc.CreateElement("colors")
            elSubEl = xmlDoc.CreateElement("clr_manholes")
            elSubEl.InnerText = "128"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_pipe_protect")
            elSubEl.InnerText = "8421504"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_mains")
            elSubEl.InnerText = "255"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_sew_innpiece")
            elSubEl.InnerText = "32768"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_modf_terrain")
            elSubEl.InnerText = "16711935"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_watter_level")
            elSubEl.InnerText = "16711680"
            element.AppendChild(elSubEl)
            elSubEl = xmlDoc.CreateElement("clr_side_run_level")
            elSubEl.InnerText = "0"
            element.AppendChild(elSubEl)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("dist_leg")
            element.InnerText = "1100"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("rotate_nm_manhole")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("sys_depth_excav")
            element.InnerText = "0"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("sys_depth_auto")
            element.InnerText = "0"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_base")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_nature_terrain")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_new_terrain")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_tab")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_frame")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_manhole")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_mains")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_innpiece")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_default")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_side_run")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_level")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("thick_manholemarks")
            element.InnerText = "1"
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsElement", ex, "")

        End Try

        Return mainElement

    End Function

    ''' <summary>
    ''' Returns a frame element that is switched on, with constant left, top, right and bottom
    ''' values.
    ''' </summary>
    Private Function CreateEnvironmentSettingsFrameElement(ByVal xmlDoc As XmlDocument) As XmlElement

        Dim mainElement As XmlElement = xmlDoc.CreateElement("frame")

        Try
            Dim element As XmlElement

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("left")
            element.InnerText = "1150"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("top")
            element.InnerText = "2570"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("right")
            element.InnerText = "2100"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("bottom")
            element.InnerText = "400"
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsFrameElement", ex, "")

        End Try

        Return mainElement

    End Function

    ''' <summary>
    ''' Returns the stamp element switched off, with on set to 0, and constant placement and size.
    ''' </summary>
    Private Function CreateEnvironmentSettingsStampElement(ByVal xmlDoc As XmlDocument) As XmlElement

        Dim mainElement As XmlElement = xmlDoc.CreateElement("stamp")

        Try
            Dim element As XmlElement

            element = xmlDoc.CreateElement("on")
            element.InnerText = "0"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("right")
            element.InnerText = "100"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("bottom")
            element.InnerText = "100"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("width")
            element.InnerText = "1800"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("height")
            element.InnerText = "1000"
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsStampElement", ex, "")

        End Try

        Return mainElement

    End Function

    ''' <summary>
    ''' Appends four bands directly to the given design_settings element: cadaster, agriculture,
    ''' parcel and catchment. Their start and end values adjoin without gaps in steps of 40, from
    ''' 2520 down to 2360. The manhole bands continue the stack at 2360, so moving one range changes
    ''' that adjacency.
    ''' </summary>
    Private Sub CreateEnvironmentSettingsUpperTableElement(ByVal xmlDoc As XmlDocument, ByRef root As XmlElement)

        Try
            Dim mainElement As XmlElement
            Dim element As XmlElement

            mainElement = xmlDoc.CreateElement("cadaster")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            ' The labelt texts are written exactly as given, so the file encoding chosen in the
            ' declaration must be able to carry their accented characters.
            element.InnerText = "ÚZEMÍ"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2480"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "2520"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("agriculture")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "POVRCH ÚZEMÍ"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2440"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "2480"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("parcel")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "PARCELY"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2400"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "2440"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("catchment")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "POVODÍ"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2360"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "2400"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsUpperTableElement", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' Appends three manhole label bands. mnhldistance runs from 2320 to 2360 and joins the upper
    ''' table. mnhldiametersch and mnhlorientation have only a start value, and mnhlorientation also
    ''' has no labelt.
    ''' </summary>
    Private Sub CreateEnvironmentSettingsManholeElement(ByVal xmlDoc As XmlDocument, ByRef root As XmlElement)

        Try
            Dim mainElement As XmlElement
            Dim element As XmlElement

            mainElement = xmlDoc.CreateElement("mnhldistance")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "VZDÁLENOST ŠACHET"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2320"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "2360"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("mnhldiametersch")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "NÁZVY ŠACHET"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2250"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("mnhlorientation")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "2180"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsManholeElement", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' Appends the scale block, measure, with constant length and height, and four bands that stack
    ''' without overlapping: 470 to 600, 370 to 450, 210 to 350 and 30 to 190.
    ''' </summary>
    Private Sub CreateEnvironmentSettingsMiddleLabelsElement(ByVal xmlDoc As XmlDocument, ByRef root As XmlElement)

        Try
            Dim mainElement As XmlElement
            Dim element As XmlElement

            mainElement = xmlDoc.CreateElement("measure")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "MĚŘÍTKO"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("measure_length")
            element.InnerText = "1000"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("measure_height")
            element.InnerText = "100"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "50"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "1530"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("desg_elev_modif_terr")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "KÓTA HLADINY"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "470"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "600"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("depth_excavation")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "HLOUBKA VÝKOPU"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "370"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "450"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("desg_pipe_top_level")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "KÓTA DNA POTRUBÍ"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "210"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "350"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("desg_elev_nature_terr")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "KÓTA TERÉNU"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "190"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsMiddleLabelsElement", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' Appends reference_plane and desg_stationing. Both carry only label text and heights, with no
    ''' on flag and no start or end values.
    ''' </summary>
    Private Sub CreateEnvironmentSettingsAxDescriptionElement(ByVal xmlDoc As XmlDocument, ByRef root As XmlElement)

        Try
            Dim mainElement As XmlElement
            Dim element As XmlElement

            mainElement = xmlDoc.CreateElement("reference_plane")

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "SROVNÁVACÍ ROVINA"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("desg_stationing")

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "STANIČENÍ [Km],[m]"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsAxDescriptionElement", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' Appends four lower-table bands that adjoin in steps of 40 from 175 to 335: slope_lenght,
    ''' dn_mater_lenght, full_flowvelocity and desg_flowvelocity, each switched on.
    ''' </summary>
    Private Sub CreateEnvironmentSettingsLowerTableElement(ByVal xmlDoc As XmlDocument, ByRef root As XmlElement)

        Try
            Dim mainElement As XmlElement
            Dim element As XmlElement

            mainElement = xmlDoc.CreateElement("slope_lenght")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "SKLON [‰] - DÉLKA [m]"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "175"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "215"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("dn_mater_lenght")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "DN [mm] - MATERIÁL - DÉLKA [m]"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "215"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "255"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("full_flowvelocity")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "KAPACITA [l/s] - RYCHLOST [m/s]"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "255"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "295"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

            mainElement = xmlDoc.CreateElement("desg_flowvelocity")

            element = xmlDoc.CreateElement("on")
            element.InnerText = "1"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("labelt")
            element.InnerText = "NAVR.PRUTOK [l/s] - RYCHLOST [m/s]"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("label_height")
            element.InnerText = "30"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("description_height")
            element.InnerText = "20"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("start")
            element.InnerText = "295"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("end")
            element.InnerText = "335"
            mainElement.AppendChild(element)

            root.AppendChild(mainElement)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateEnvironmentSettingsLowerTableElement", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' The function creates the child element of the topology element. 
    ''' </summary>
    ''' <remarks>
    ''' This type of the element is "navigation".
    ''' </remarks>
    Private Function CreateTopologyNavigationElement(ByVal xmlDoc As XmlDocument) As XmlElement
        ' A fixed navigation entry with origin 0.00, 0.00 and an oriented angle of 180.00; no
        ' feature data is read.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("navigation")

        Try
            Dim element As XmlElement = xmlDoc.CreateElement("coordinate_x")
            element.InnerText = "0.00"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("coordinate_y")
            element.InnerText = "0.00"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("oriented_angle")
            element.InnerText = "180.00"
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyNavigationElement", ex, "")

        End Try

        Return mainElement
    End Function

    ''' <summary>
    ''' The function creates the child element of the topology element. 
    ''' </summary>
    ''' <remarks>
    ''' This type of the element is "manhole".
    ''' </remarks>
    Private Function CreateTopologyManholeElement(ByVal xmlDoc As XmlDocument,
                                                  ByVal pozice As Integer,
                                                  ByVal stationing As Double,
                                                  ByVal uzel As IFeature,
                                                  ByVal ListOfUsek As List(Of IFeature)) As XmlElement
        ' pozice is the node's index in the chain: 0 for the downstream end and ListOfUsek.Count
        ' for the upstream end. It decides which neighbour sections supply the levels, the angle,
        ' the name suffix and the excluded connection.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("manhole")
        Dim element As XmlElement

        Try
            ' The common fields must be added first, because the angle code below appends to the
            ' name child through SelectSingleNode, which returns Nothing if
            ' FillCommonElementsOfManholes did not create it.
            FillCommonElementsOfManholes(xmlDoc, mainElement, pozice, stationing, uzel, ListOfUsek)

            element = xmlDoc.CreateElement("lower_level")
            Dim val As Double = GetNodeInvertLevel(uzel)
            ' A missing invert level is written as 0.
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            mainElement.AppendChild(element)

            ' subbase and both margins are constants for every manhole.
            element = xmlDoc.CreateElement("subbase")
            element.InnerText = "0.00"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("upper_margin")
            element.InnerText = "0.50"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("lower_margin")
            element.InnerText = "0.50"
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("atyp")
            ' atyp is 1 when the decimal text of SubType begins with 2, for example 2 or 205; 105
            ' gives 0.
            Select Case uzel.SubType.ToString.Substring(0, 1)
                Case "2"
                    element.InnerText = "1"
                Case Else
                    element.InnerText = "0"
            End Select
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("angle")
            ' Rotation--------------------------------------------------------
            Dim k_usek_table As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            Dim arrUseky As List(Of IFeature) = Nothing
            Dim pipe_usek_dwn_str As IFeature = Nothing
            Dim pipe_usek_up_str As IFeature = Nothing
            ' At the downstream end the chain has no section below the node, so the first k_usek
            ' whose FROM_FEATURE_ID is this node stands in as the downstream pipe. Its sewer name,
            ' or its ID, is appended to the name after $V. With no such pipe, $K is appended and
            ' the angle stays 180.
            If (pozice = 0) Then
                arrUseky = k_usek_table.SelectFeatures(String.Format("FROM_FEATURE_ID='{0}'", uzel.sellaTiaID))
                If (arrUseky IsNot Nothing AndAlso arrUseky.Count > 0) Then
                    pipe_usek_dwn_str = arrUseky(0)
                    Dim strSewerName As String = GetPipeSewerName(pipe_usek_dwn_str)
                    If (strSewerName.Length < 1) Then
                        strSewerName = pipe_usek_dwn_str.sellaTiaID
                    End If
                    mainElement.SelectSingleNode("name").InnerText &= "$V" & strSewerName
                Else
                    pipe_usek_dwn_str = Nothing
                    mainElement.SelectSingleNode("name").InnerText &= "$K"
                End If
                pipe_usek_up_str = ListOfUsek(pozice)

                val = 180
            ElseIf (pozice = ListOfUsek.Count) Then
                pipe_usek_dwn_str = ListOfUsek(pozice - 1)
                pipe_usek_up_str = Nothing
                arrUseky = k_usek_table.SelectFeatures(String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))
                If (arrUseky Is Nothing OrElse arrUseky.Count <= 0) Then
                    mainElement.SelectSingleNode("name").InnerText &= "$S"
                End If
                val = 0
            Else
                pipe_usek_dwn_str = ListOfUsek(pozice - 1)
                pipe_usek_up_str = ListOfUsek(pozice)
            End If
            ' When both neighbours are known, the angle is 360 minus the oriented angle through
            ' the downstream pipe's last vertex, the upstream section's last vertex and the
            ' upstream section's first vertex, rounded to 2 decimals. For example, an oriented
            ' angle of 90 gives 270.
            If (pipe_usek_dwn_str IsNot Nothing AndAlso pipe_usek_up_str IsNot Nothing) Then
                val = sellaTiaObvebexMath.GetAngleBetweenThreePoints_Oriented(pipe_usek_dwn_str.GraphicObject.Vertex(pipe_usek_dwn_str.GraphicObject.Vertexes.Count - 1),
                                                                       pipe_usek_up_str.GraphicObject.Vertex(pipe_usek_up_str.GraphicObject.Vertexes.Count - 1),
                                                                       pipe_usek_up_str.GraphicObject.Vertex(0))
                val = 360 - val
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
            mainElement.AppendChild(element)
            ' House connections to manhole----------------------------------------------------------
            arrUseky = k_usek_table.SelectFeatures(String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))
            If (arrUseky IsNot Nothing AndAlso arrUseky.Count > 0) Then
                If (pozice < ListOfUsek.Count) Then
                    arrUseky.Remove(pipe_usek_up_str)
                End If
                If (arrUseky.Count > 0) Then
                    For i As Integer = 0 To arrUseky.Count - 1
                        element = CreateTopologyHouseConnectionToManholeElement(xmlDoc, arrUseky(i), pipe_usek_dwn_str, pipe_usek_up_str)
                        mainElement.AppendChild(element)
                    Next
                End If
            End If
            ' End House connections to manhole---------------------------------------------------------

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyManholeElement", ex, "")

        End Try

        Return mainElement
    End Function

    ''' <summary>
    ''' The function creates the child element of the topology element. 
    ''' </summary>
    ''' <remarks>
    ''' This type of the element is "material".
    ''' </remarks>
    Private Function CreateTopologyMaterialElement(ByVal xmlDoc As XmlDocument,
                                                   ByVal pozice As Integer,
                                                   ByVal stationing As Double,
                                                   ByVal ListOfUsek As List(Of IFeature)) As XmlElement
        ' Describes section pozice. Stationing is the run's end from the material pass. name, dn
        ' and material_typ depend on the section's table. roughness and manning start at 0.0001
        ' and 0.014, and only a k_usek material lookup can replace them.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("material")
        Dim element As XmlElement

        Try
            ' The id is the section's feature ID, which is the last section of a merged run.
            mainElement.SetAttribute("id", ListOfUsek(pozice).sellaTiaID)

            element = xmlDoc.CreateElement("stationing")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(stationing)
            mainElement.AppendChild(element)

            Dim diameter As Double = 0
            Dim roughness As Double = 0.0001
            Dim manning As Double = 0.014

            If String.Equals(ListOfUsek(pozice).Parent.Name, "k_usek") = True Then

                element = xmlDoc.CreateElement("material_typ")
                Dim profile_type As Integer = GetPipeProfileType(ListOfUsek(pozice))
                ' Profile types 1 to 3 are written unchanged; any other value, including 4, is
                ' written as 1.
                If profile_type < 1 OrElse 3 < profile_type Then
                    element.InnerText = "1"
                Else
                    element.InnerText = profile_type.ToString
                End If
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("name")
                Dim strMaterialName As String = GetPipeMaterialName(ListOfUsek(pozice))
                If strMaterialName.Length < 1 Then
                    strMaterialName = "m?"
                End If
                ' Profile types outside 1 to 4 put the profile name before the material, giving p?
                ' - m? when both are empty. Types 1 to 4 write the material alone.
                If profile_type < 1 OrElse 4 < profile_type Then
                    Dim strProfileName As String = GetPipeProfileName(ListOfUsek(pozice))
                    If strProfileName.Length < 1 Then
                        strProfileName = "p?"
                    End If
                    element.InnerText = String.Format("{0} - {1}", strProfileName, strMaterialName)
                Else
                    element.InnerText = strMaterialName
                End If
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("dn")
                diameter = GetPipeProfileHeight(ListOfUsek(pozice))
                If diameter = Integer.MaxValue Then
                    diameter = 0
                End If
                ' For those same profile types, a zero height falls back to the height that
                ' GetProfileWidthAndHeight gives for the profile name. dn is the height times 1000
                ' converted with CInt, for example 0.3 gives 300.
                If profile_type < 1 OrElse 4 < profile_type Then
                    If diameter = 0 Then
                        Dim strProfileName As String = GetPipeProfileName(ListOfUsek(pozice))
                        Dim width As Double = 0
                        Dim height As Double = 0
                        If strProfileName.Length > 0 AndAlso sellaTiaObvebexMain.CommonData.GetProfileWidthAndHeight(strProfileName, width, height) Then
                            diameter = height
                        End If
                    End If
                End If
                element.InnerText = CInt(1000 * diameter).ToString
                mainElement.AppendChild(element)

                ' Roughness and manning are looked up by material name, and the defaults are
                ' handed over to be replaced. k_otvor, k_preliv and other sections skip this
                ' lookup and keep the defaults.
                Dim strMaterialID As String = GetPipeMaterialName(ListOfUsek(pozice))
                If strMaterialID.Length > 0 Then
                    GetMaterialRoughnessParameters(strMaterialID, roughness, manning)
                End If

            ElseIf String.Equals(ListOfUsek(pozice).Parent.Name, "k_otvor") = True Then

                ' Orifice sections follow the same type and dn rules but have no material. Their
                ' name is orifice for types 1 to 4, and otherwise the profile name followed by m?.
                element = xmlDoc.CreateElement("material_typ")
                Dim profile_type As Integer = GetPipeProfileType(ListOfUsek(pozice))
                If profile_type < 1 OrElse 3 < profile_type Then
                    element.InnerText = "1"
                Else
                    element.InnerText = profile_type.ToString
                End If
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("name")
                If profile_type < 1 OrElse 4 < profile_type Then
                    Dim strProfileName As String = GetPipeProfileName(ListOfUsek(pozice))
                    If strProfileName.Length < 1 Then
                        strProfileName = "p?"
                    End If
                    element.InnerText = String.Format("{0} - m?", strProfileName)
                Else
                    element.InnerText = "orifice"
                End If
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("dn")
                diameter = GetPipeProfileHeight(ListOfUsek(pozice))
                If diameter = Integer.MaxValue Then
                    diameter = 0
                End If
                If profile_type < 1 OrElse 4 < profile_type Then
                    If diameter = 0 Then
                        Dim strProfileName As String = GetPipeProfileName(ListOfUsek(pozice))
                        Dim width As Double = 0
                        Dim height As Double = 0
                        If strProfileName.Length > 0 AndAlso sellaTiaObvebexMain.CommonData.GetProfileWidthAndHeight(strProfileName, width, height) Then
                            diameter = height
                        End If
                    End If
                End If
                element.InnerText = CInt(1000 * diameter).ToString
                mainElement.AppendChild(element)

            ElseIf String.Equals(ListOfUsek(pozice).Parent.Name, "k_preliv") = True Then

                ' Weir sections always write material_typ 1, and dn comes only from the shape
                ' rules below.
                element = xmlDoc.CreateElement("material_typ")
                element.InnerText = "1"
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("name")
                diameter = 0
                Dim dim_2 As String = String.Empty
                ' The weir name and dn depend on the shape. Shape 1 uses only the height. Shape 2
                ' writes width/height times 1000, for example 0.5 and 0.2 give 500/200, with w? or
                ' /h? for a missing part. Shape 3 uses the profile name, or p?, and takes a zero
                ' height from the profile table. Any other shape gives dn 0.
                Select Case GetWeirOverflowShape(ListOfUsek(pozice))
                    Case 1
                        diameter = GetWeirOverflowHeight(ListOfUsek(pozice))
                        If diameter = Integer.MaxValue Then
                            diameter = 0
                        End If
                    Case 2
                        diameter = GetWeirOverflowWidth(ListOfUsek(pozice))
                        If diameter = Integer.MaxValue Then
                            dim_2 = "w?"
                        Else
                            dim_2 = CInt(1000 * diameter).ToString
                        End If
                        diameter = GetWeirOverflowHeight(ListOfUsek(pozice))
                        If diameter = Integer.MaxValue Then
                            diameter = 0
                            dim_2 &= "/h?"
                        Else
                            dim_2 &= "/" & CInt(1000 * diameter).ToString
                        End If
                    Case 3
                        diameter = GetWeirOverflowHeight(ListOfUsek(pozice))
                        If diameter = Integer.MaxValue Then
                            diameter = 0
                        End If
                        dim_2 = GetPipeProfileName(ListOfUsek(pozice))
                        If dim_2.Length < 1 Then
                            dim_2 = "p?"
                        Else
                            If diameter = 0 Then
                                Dim width_2 As Double = 0
                                Dim height_2 As Double = 0
                                If sellaTiaObvebexMain.CommonData.GetProfileWidthAndHeight(dim_2, width_2, height_2) Then
                                    diameter = height_2
                                End If
                            End If
                        End If
                End Select
                ' With no dimension text the name is just OK; otherwise the dimension text is
                ' followed by - OK.
                If dim_2.Length < 1 Then
                    element.InnerText = "OK"
                Else
                    element.InnerText = dim_2 & " - OK"
                End If
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("dn")
                element.InnerText = CInt(1000 * diameter).ToString
                mainElement.AppendChild(element)

            Else

                ' Sections from any other table get fixed placeholder values.
                element = xmlDoc.CreateElement("material_typ")
                element.InnerText = "1"
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("name")
                element.InnerText = "p? - CS"
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("dn")
                element.InnerText = "0"
                mainElement.AppendChild(element)

            End If

            element = xmlDoc.CreateElement("roughness")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(roughness)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("manning")
            ' manning is written as its reciprocal, so the default 0.014 gives about 71.43, and a
            ' zero value from the lookup gives infinity rather than an exception.
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(1 / manning)
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyManholeElement", ex, "")

        End Try

        Return mainElement
    End Function

    ''' <summary>
    ''' The function creates the child element of the topology element. 
    ''' </summary>
    ''' <remarks>
    ''' This type of the element is "connection".
    ''' </remarks>
    Private Function CreateTopologyHouseConnectionToManholeElement(ByVal xmlDoc As XmlDocument,
                                                                   ByVal usek As IFeature,
                                                                   ByVal dwnstr_usek As IFeature,
                                                                   ByVal upstr_usek As IFeature) As XmlElement
        ' Builds one connection child for a pipe usek that ends at the manhole. dwnstr_usek and
        ' upstr_usek are the manhole's neighbour sections and can be Nothing at either end of the
        ' chain.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("connection")
        Dim element As XmlElement

        Try
            element = xmlDoc.CreateElement("name")
            ' The name is the pipe's sewer name, or its feature ID when the sewer name is empty.
            Dim strName As String = GetPipeSewerName(usek)
            If strName.Length < 1 Then
                strName = usek.sellaTiaID
            End If
            element.InnerText = strName
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("bottom_level")
            ' The bottom level is the pipe's downstream level rounded to 2 decimals, or 0 when
            ' missing.
            Dim val As Double = GetPipeDownstreamLevel(usek, False)
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("dn")
            ' dn is 1000 times the profile height, or -1 when missing.
            val = GetPipeProfileHeight(usek)
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(1000 * val)
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("flow")
            ' Flow takes the max flow and falls back to the real flow. It is written times 1000
            ' and rounded to 1 decimal, for example 0.01234 gives 12.3, or -1 when both are
            ' missing.
            val = GetPipeMaxFlow(usek)
            If val = Integer.MaxValue Then
                val = GetPipeRealFlow(usek)
            End If
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(1000 * val, 1))
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("angle")
            ' With no neighbour sections the angle is 270. With only the upstream section, it is
            ' 360 minus the oriented angle through that section's first and last vertices and the
            ' connection's first vertex, plus 180, and it is not wrapped, so 90 gives 450.
            ' Otherwise it is measured from the downstream section's last and first vertices.
            If (dwnstr_usek Is Nothing) Then
                If (upstr_usek Is Nothing) Then
                    val = 270
                Else
                    val = sellaTiaObvebexMath.GetAngleBetweenThreePoints_Oriented(upstr_usek.GraphicObject.Vertex(0),
                                                                           upstr_usek.GraphicObject.Vertex(upstr_usek.GraphicObject.Vertexes.Count - 1),
                                                                           usek.GraphicObject.Vertex(0))
                    val = 360 - val
                    val += 180
                End If
            Else
                val = sellaTiaObvebexMath.GetAngleBetweenThreePoints_Oriented(dwnstr_usek.GraphicObject.Vertex(dwnstr_usek.GraphicObject.Vertexes.Count - 1),
                                                                       dwnstr_usek.GraphicObject.Vertex(0),
                                                                       usek.GraphicObject.Vertex(0))
                val = 360 - val
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyHouseConnectionToManholeElement", ex, "")

        End Try

        Return mainElement
    End Function

    ''' <summary>
    ''' The function creates the child element of the topology element. 
    ''' </summary>
    ''' <remarks>
    ''' This type of the element is "terrain".
    ''' </remarks>
    Private Function CreateTopologyTerrainElement(ByVal xmlDoc As XmlDocument,
                                                  ByVal pozice As Integer,
                                                  ByVal stationing As Double,
                                                  ByVal uzel As IFeature,
                                                  ByVal ListOfUsek As List(Of IFeature)) As XmlElement
        ' Writes the same id, stationing, name, terrain and pipe levels as a manhole, plus subbase
        ' 0.00, but no invert, margins, angle or connections. It is called only from
        ' FictiveManholeSolution.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("terrain")
        Dim element As XmlElement

        Try
            FillCommonElementsOfManholes(xmlDoc, mainElement, pozice, stationing, uzel, ListOfUsek)

            element = xmlDoc.CreateElement("subbase")
            element.InnerText = "0.00"
            mainElement.AppendChild(element)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyCrossingElement", ex, "")

        End Try

        Return mainElement
    End Function

    Private Function CreateTopologySewerInnerPieceElement(ByVal xmlDoc As XmlDocument,
                                                          ByVal stationing As Double,
                                                          ByVal inner_piece As IFeature,
                                                          ByVal inflow_pipe As IFeature) As XmlElement
        ' This overload is used by FictiveManholeSolution. It works out the side code from the
        ' geometry between the inner piece and the inflow pipe instead of taking it as an
        ' argument.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("sew_innpiece")
        Dim element As XmlElement

        Try
            Dim val As Double
            mainElement.SetAttribute("id", inner_piece.sellaTiaID)

            element = xmlDoc.CreateElement("stationing")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(stationing)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("orientation")
            val = 0
            ' Which end of inflow_pipe shares the inner piece's ToConnection feature decides the
            ' measurement. A match with its ToConnection uses the inflow's first and last vertices
            ' with the piece's first vertex. A match with its FromConnection uses the piece's own
            ' vertices with the inflow's last vertex. No match gives 90.
            If String.Equals(inner_piece.ToConnection.FeatureID, inflow_pipe.ToConnection.FeatureID) = True Then
                val = sellaTiaObvebexMath.GetAngleBetweenThreePoints_Oriented(inflow_pipe.GraphicObject.Vertex(0),
                                                                       inflow_pipe.GraphicObject.Vertex(inflow_pipe.GraphicObject.Vertexes.Count - 1),
                                                                       inner_piece.GraphicObject.Vertex(0))
            ElseIf String.Equals(inner_piece.ToConnection.FeatureID, inflow_pipe.FromConnection.FeatureID) = True Then
                val = sellaTiaObvebexMath.GetAngleBetweenThreePoints_Oriented(inner_piece.GraphicObject.Vertex(0),
                                                                       inner_piece.GraphicObject.Vertex(inner_piece.GraphicObject.Vertexes.Count - 1),
                                                                       inflow_pipe.GraphicObject.Vertex(inflow_pipe.GraphicObject.Vertexes.Count - 1))
            Else
                val = 90
            End If
            ' Angles from 0 to 180 inclusive give orientation 60 and anything else gives 62, for
            ' example 90 gives 60 and 270 gives 62.
            If 0 <= val AndAlso val <= 180 Then
                element.InnerText = "60"
            Else
                element.InnerText = "62"
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("dn")
            ' dn is CInt of 1000 times the height before formatting, so it is a whole number, or
            ' -1 when missing.
            val = GetPipeProfileHeight(inner_piece)
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(CInt(1000 * val))
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("flow")
            val = GetPipeMaxFlow(inner_piece)
            If val = Integer.MaxValue Then
                val = GetPipeRealFlow(inner_piece)
            End If
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(1000 * val, 1))
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("name")
            ' The name is the pipe note, or ID followed by the feature ID when the note is empty.
            Dim strName As String = GetPipeNote(inner_piece)
            If strName.Length < 1 Then
                strName = String.Format("ID {0}", inner_piece.sellaTiaID)
            End If
            element.InnerText = strName
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologySewerInnerPieceElement", ex, "")

        End Try

        Return mainElement
    End Function

    Private Function CreateTopologySewerInnerPieceElement(ByVal xmlDoc As XmlDocument,
                                                          ByVal stationing As Double,
                                                          ByVal house_connection As IFeature,
                                                          ByVal is_on_the_right_side As Boolean) As XmlElement
        ' This overload is used by the side-inflow pass. is_on_the_right_side True gives
        ' orientation 60 and False gives 62. dn, flow and name follow the same rules as the
        ' geometric overload.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("sew_innpiece")
        Dim element As XmlElement

        Try
            Dim val As Double = 0
            mainElement.SetAttribute("id", house_connection.sellaTiaID)

            element = xmlDoc.CreateElement("stationing")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(stationing)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("orientation")
            If is_on_the_right_side Then
                element.InnerText = "60"
            Else
                element.InnerText = "62"
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("dn")
            val = GetPipeProfileHeight(house_connection)
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(CInt(1000 * val))
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("flow")
            val = GetPipeMaxFlow(house_connection)
            If val = Integer.MaxValue Then
                val = GetPipeRealFlow(house_connection)
            End If
            If val = Integer.MaxValue Then
                element.InnerText = "-1"
            Else
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(1000 * val, 1))
            End If
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("name")
            Dim strName As String = GetPipeNote(house_connection)
            If strName.Length < 1 Then
                strName = String.Format("ID {0}", house_connection.sellaTiaID)
            End If
            element.InnerText = strName
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologySewerInnerPieceElement", ex, "")

        End Try

        Return mainElement
    End Function

    Private Function CreateTopologyCrossingElement(ByVal xmlDoc As XmlDocument,
                                                   ByVal pozice As Integer,
                                                   ByVal stationing As Double,
                                                   ByVal cross_point_index As Integer) As XmlElement
        Dim mainElement As XmlElement = xmlDoc.CreateElement("object_crossing")
        Dim element As XmlElement

        Try
            ' The id is the running counter from the crossing pass, not a feature ID.
            mainElement.SetAttribute("id", pozice.ToString)

            element = xmlDoc.CreateElement("stationing")
            ' cross_point_index indexes ListOfCrossingPoints. The stationing is the section-end
            ' position minus system_feature_distance, for example 20.35 - 3.2 = 17.15.
            Dim val As Double = stationing - sellaTiaObvebexMain.ListOfCrossingPoints.Item(cross_point_index).system_feature_distance
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("bottom_level")
            ' bottom_level is the crossing point's Z coordinate rounded to 2 decimals.
            val = sellaTiaObvebexMain.ListOfCrossingPoints.Item(cross_point_index).point.Z
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("profile")
            ' profile is sirka times 1000 rounded to a whole number, for example 0.25 gives 250.
            val = 1000.0F * sellaTiaObvebexMain.ListOfCrossingPoints.Item(cross_point_index).sirka
            element.InnerText = Math.Round(val, 0).ToString
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("name")
            element.InnerText = sellaTiaObvebexMain.ListOfCrossingPoints.Item(cross_point_index).description
            mainElement.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateTopologyCrossingElement", ex, "")

        End Try

        Return mainElement
    End Function

    Private Function CreateImportResultNodeElement(ByVal xmlDoc As XmlDocument,
                                                   ByVal index As Integer,
                                                   ByVal stationing As Double,
                                                   ByVal ListOfUsek As List(Of IFeature)) As XmlElement
        ' Builds one result node for section index at the given stationing. A stationing of 0 also
        ' switches the levels from upstream to downstream, which the import pass relies on when a
        ' non-k_usek section comes before a k_usek one.
        Dim mainElement As XmlElement = xmlDoc.CreateElement("import_result_node")
        Dim element As XmlElement

        Try
            Dim i As Integer = index
            Dim val As Double
            element = xmlDoc.CreateElement("stationing")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(stationing)
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("full_flow")
            val = GetPipeCapacityFlow(ListOfUsek(i))
            If val = Integer.MaxValue Then
                val = 0
            End If
            ' Flows are written times 1000 and rounded to 1 decimal. full_velocity is rounded to 2
            ' decimals and max_velocity to 1. Any value still missing becomes 0.
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(1000 * val, 1))
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("full_velocity")
            val = GetPipeCapacityVelocity(ListOfUsek(i))
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
            mainElement.AppendChild(element)

            ' max_flow and max_velocity take the max value first and fall back to the real one.
            element = xmlDoc.CreateElement("max_flow")
            val = GetPipeMaxFlow(ListOfUsek(i))
            If val = Integer.MaxValue Then
                val = GetPipeRealFlow(ListOfUsek(i))
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(1000 * val, 1))
            mainElement.AppendChild(element)

            element = xmlDoc.CreateElement("max_velocity")
            val = GetPipeMaxVelocity(ListOfUsek(i))
            If val = Integer.MaxValue Then
                val = GetPipeRealVelocity(ListOfUsek(i))
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 1))
            mainElement.AppendChild(element)

            ' At stationing 0, max_level and max_level_in are both the section's downstream water
            ' level, with max first and real as the fallback.
            If stationing = 0 Then
                element = xmlDoc.CreateElement("max_level")
                val = GetPipeMaxDownstreamWaterLevel(ListOfUsek(i))
                If val = Integer.MaxValue Then
                    val = GetPipeRealDownstreamWaterLevel(ListOfUsek(i))
                End If
                If val = Integer.MaxValue Then
                    val = 0
                End If
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("max_level_in")
                val = GetPipeMaxDownstreamWaterLevel(ListOfUsek(i))
                If val = Integer.MaxValue Then
                    val = GetPipeRealDownstreamWaterLevel(ListOfUsek(i))
                End If
                If val = Integer.MaxValue Then
                    val = 0
                End If
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
                mainElement.AppendChild(element)
            Else
                ' Away from stationing 0, max_level is the section's upstream water level.
                element = xmlDoc.CreateElement("max_level")
                val = GetPipeMaxUpstreamWaterLevel(ListOfUsek(i))
                If val = Integer.MaxValue Then
                    val = GetPipeRealUpstreamWaterLevel(ListOfUsek(i))
                End If
                If val = Integer.MaxValue Then
                    val = 0
                End If
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
                mainElement.AppendChild(element)

                element = xmlDoc.CreateElement("max_level_in")
                ' max_level_in repeats the upstream level for the last section or before a
                ' non-k_usek section. Otherwise it is the next k_usek section's downstream level,
                ' so it can differ from max_level where two pipes meet.
                If index = ListOfUsek.Count - 1 Then
                    val = GetPipeMaxUpstreamWaterLevel(ListOfUsek(i))
                    If val = Integer.MaxValue Then
                        val = GetPipeRealUpstreamWaterLevel(ListOfUsek(i))
                    End If
                    If val = Integer.MaxValue Then
                        val = 0
                    End If
                Else
                    If String.Equals(ListOfUsek(i + 1).Parent.Name, "k_usek") = True Then
                        val = GetPipeMaxDownstreamWaterLevel(ListOfUsek(i + 1))
                        If val = Integer.MaxValue Then
                            val = GetPipeRealDownstreamWaterLevel(ListOfUsek(i + 1))
                        End If
                    Else
                        val = GetPipeMaxUpstreamWaterLevel(ListOfUsek(i))
                        If val = Integer.MaxValue Then
                            val = GetPipeRealUpstreamWaterLevel(ListOfUsek(i))
                        End If
                    End If
                    If val = Integer.MaxValue Then
                        val = 0
                    End If
                End If
                element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(Math.Round(val, 2))
                mainElement.AppendChild(element)

            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:CreateImportResultNodeElement", ex, "")

        End Try

        Return mainElement
    End Function

    ''' <summary>
    ''' If there is a point for coexistence of sewer and road network but 
    ''' with out the existing manhole then there is the need for creating a fictive 
    ''' manhole in the profile.
    ''' </summary>
    Private Sub FictiveManholeSolution(ByVal xmlDoc As XmlDocument,
                                       ByRef root As XmlElement,
                                       ByVal pozice As Integer,
                                       ByVal stationing As Double,
                                       ByVal uzel As IFeature,
                                       ByVal ListOfUsek As List(Of IFeature))
        ' Writes the terrain point, then one inner piece for each other k_usek ending at this
        ' node, excluding the list section at pozice. Each piece is placed at the node's own
        ' stationing. It is compared against the upstream-side section, or the last section when
        ' pozice equals ListOfUsek.Count.
        Try
            Dim element As XmlElement = CreateTopologyTerrainElement(xmlDoc, pozice, stationing, uzel, ListOfUsek)
            root.AppendChild(element)

            Dim arrUseky As List(Of IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").SelectFeatures(String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))
            If (arrUseky IsNot Nothing AndAlso arrUseky.Count > 0) Then
                ' Removal goes through List.Remove, which matches by Equals; at the upstream end
                ' there is no list section to exclude.
                If (pozice < ListOfUsek.Count) Then
                    arrUseky.Remove(ListOfUsek(pozice))
                End If
                If (arrUseky.Count > 0) Then
                    Dim pipe_in As IFeature = Nothing
                    For v As Integer = 0 To arrUseky.Count - 1
                        If (pozice < ListOfUsek.Count) Then
                            pipe_in = ListOfUsek(pozice)
                        Else
                            pipe_in = ListOfUsek(pozice - 1)
                        End If
                        element = CreateTopologySewerInnerPieceElement(xmlDoc,
                                                                       stationing,
                                                                       arrUseky(v),
                                                                       pipe_in)
                        root.AppendChild(element)
                    Next
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:FictiveManholeSolution", ex, "")
        End Try
    End Sub

    Private Sub FillCommonElementsOfManholes(ByVal xmlDoc As XmlDocument,
                                       ByRef root As XmlElement,
                                       ByVal pozice As Integer,
                                       ByVal stationing As Double,
                                       ByVal uzel As IFeature,
                                       ByVal ListOfUsek As List(Of IFeature))
        Try
            ' Shared by manhole and terrain elements: the id attribute and the name child both
            ' hold the node's sellaTiaID.
            root.SetAttribute("id", uzel.sellaTiaID)

            Dim element As XmlElement
            Dim val As Double

            element = xmlDoc.CreateElement("stationing")
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(stationing)
            root.AppendChild(element)

            element = xmlDoc.CreateElement("name")
            element.InnerText = uzel.sellaTiaID
            root.AppendChild(element)

            element = xmlDoc.CreateElement("elev_nature_terr")
            ' elev_nature_terr and elev_modif_terr both take the node's terrain level, or 0 when
            ' missing.
            val = GetNodeTerrainLevel(uzel)
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            root.AppendChild(element)


            element = xmlDoc.CreateElement("elev_modif_terr")
            val = GetNodeTerrainLevel(uzel)
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            root.AppendChild(element)
            element = xmlDoc.CreateElement("pipe_top_level")
            ' pipe_top_level comes from the upstream-side section ListOfUsek(pozice). It is the
            ' downstream level for k_usek, the crest level for k_preliv and k_otvor, and the node
            ' invert for other tables and at the upstream end where pozice equals the count.
            If pozice = ListOfUsek.Count Then
                val = GetNodeInvertLevel(uzel)
            Else
                If String.Equals(ListOfUsek(pozice).Parent.Name, "k_usek") = True Then
                    val = GetPipeDownstreamLevel(ListOfUsek(pozice), False)
                ElseIf String.Equals(ListOfUsek(pozice).Parent.Name, "k_preliv") = True Then
                    val = GetWeirCrestLevel(ListOfUsek(pozice))
                ElseIf String.Equals(ListOfUsek(pozice).Parent.Name, "k_otvor") = True Then
                    val = GetWeirCrestLevel(ListOfUsek(pozice))
                Else
                    val = GetNodeInvertLevel(uzel)
                End If
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            root.AppendChild(element)

            element = xmlDoc.CreateElement("pipe_bott_level")
            ' pipe_bott_level mirrors this with ListOfUsek(pozice - 1) and its upstream level, and
            ' uses the node invert at pozice 0. Either level is written as 0 when missing.
            If pozice = 0 Then
                val = GetNodeInvertLevel(uzel)
            Else
                If String.Equals(ListOfUsek(pozice - 1).Parent.Name, "k_usek") = True Then
                    val = GetPipeUpstreamLevel(ListOfUsek(pozice - 1), False)
                ElseIf String.Equals(ListOfUsek(pozice - 1).Parent.Name, "k_preliv") = True Then
                    val = GetWeirCrestLevel(ListOfUsek(pozice - 1))
                ElseIf String.Equals(ListOfUsek(pozice - 1).Parent.Name, "k_otvor") = True Then
                    val = GetWeirCrestLevel(ListOfUsek(pozice - 1))
                Else
                    val = GetNodeInvertLevel(uzel)
                End If
            End If
            If val = Integer.MaxValue Then
                val = 0
            End If
            element.InnerText = sellaTiaObvebexMain.GetSQLFormOfNumber(val)
            root.AppendChild(element)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:FillCommonElementsOfManholes", ex, "")

        End Try

    End Sub

    ''' <summary>
    ''' Two sections count as one material run only when profile type, profile name and material
    ''' name all match. The names are compared ordinally and case-sensitively, and any exception
    ''' counts as different.
    ''' </summary>
    Private Function IsTheSameMaterialType(ByVal usek_1 As IFeature, ByVal usek_2 As IFeature) As Boolean
        Try
            Dim type_usek_1 As Integer = GetPipeProfileType(usek_1)
            Dim type_usek_2 As Integer = GetPipeProfileType(usek_2)
            If (type_usek_1 = type_usek_2) Then
                Dim name_usek_1 As String = GetPipeProfileName(usek_1)
                Dim name_usek_2 As String = GetPipeProfileName(usek_2)
                If (String.Equals(name_usek_1, name_usek_2) = True) Then
                    Dim mat_name_1 As String = GetPipeMaterialName(usek_1)
                    Dim mat_name_2 As String = GetPipeMaterialName(usek_2)
                    If (String.Equals(mat_name_1, mat_name_2) = True) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:IsTheSameMaterialType", ex, "")
        End Try
        Return False
    End Function

#Region "Get attributes values from attribute to specific value."

    ''' <summary>
    ''' Returns the named attribute's text, trying GetNamedItem first and then Attributes.Item. An
    ''' empty string means root is Nothing, has no attributes, or lacks that name. Attributes is
    ''' Nothing for non-element nodes, so those throw, are logged, and also return an empty string.
    ''' </summary>
    Public Function GetElementAttributeValue(ByVal root As XmlNode, ByVal strAttributeName As String) As String
        Try
            If root IsNot Nothing AndAlso root.Attributes.Count > 0 Then
                Dim item As XmlNode = root.Attributes.GetNamedItem(strAttributeName)
                If item IsNot Nothing Then
                    Return item.InnerText
                Else
                    Dim attr As XmlAttribute = root.Attributes.Item(strAttributeName)
                    If attr IsNot Nothing Then
                        Return attr.Value
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSXML:GetElementAttributeValue", ex, "")
        End Try
        Return String.Empty
    End Function

#End Region

#End Region

End Module
