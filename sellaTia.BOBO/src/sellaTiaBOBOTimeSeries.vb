' Reads and writes an XML file of comparison definitions and loads measured time series from text
' files so they can be set against computed series. LoadCompareDefinitionFile fills the shared
' TSCompareHeader and TSCompareDef, and SaveCompareDefinitionFile writes them back under the same
' element and attribute names. LoadMeasuredData then walks TSCompareDef and stores one X list and
' one Y list per definition key in TSDataMeasured, so the definition file must be loaded first.
' OpenFileOfTimeSeries picks a text layout from the token counts of the first lines and hands the
' lines to one of the GetTimeSeries_ parsers. Each parser turns rows into points: X is a day-based
' number and Y is the value, and points are kept in strictly rising X order.
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Text

Imports sellaTia.Common

Module sellaTiaBOBOTimeSeries

#Region "Definitions for MOUSE external Compare and BOBO internal Compare"

    ''' <summary>
    ''' Rebuilds TSCompareDef from the file, so any earlier definitions are gone even when the file
    ''' is missing, has the wrong root or fails part way. Items are only read after the header
    ''' because each item's default series type comes from TSCompareHeader.engine.
    ''' </summary>
    Friend Sub LoadCompareDefinitionFile(ByVal strFileName As String)
        Try
            ' The dictionary is reused when it already exists, so other code holding a reference
            ' to it sees the new contents.
            If (TSCompareDef Is Nothing) Then
                TSCompareDef = New Dictionary(Of String, structCompareDefinitionItem)
            Else
                TSCompareDef.Clear()
            End If

            ' A missing file is not reported; TSCompareDef is simply left empty.
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim xmlDoc = New XmlDocument()
                xmlDoc.Load(strFileName)

                Dim xmlRoot = xmlDoc.DocumentElement

                ' The root element name is the only check that the XML is a comparison definition
                ' file; on a mismatch the error text is shown and nothing is loaded.
                If (Not String.Equals(xmlRoot.Name, "sellaTia.Bobo.TSCompare")) Then
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_file_no_ts_compare_definition"), strFileName, vbNewLine),
                                    unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim xmlItem = xmlRoot.SelectSingleNode("header")
                If Not xmlItem Is Nothing Then
                    If xmlItem.HasChildNodes Then
                        ' The header is only read when it has child elements, so an empty header
                        ' leaves every TSCompareHeader field as it was.
                        LoadHeaderElement(xmlItem)
                    End If
                End If

                xmlItem = xmlRoot.SelectSingleNode("items")
                If Not xmlItem Is Nothing Then
                    If xmlItem.HasChildNodes Then
                        Dim xmlNodeList = xmlItem.SelectNodes("item")

                        If (Not xmlNodeList Is Nothing) Then
                            If xmlNodeList.Count > 0 Then
                                Dim strItemKey As String = String.Empty
                                Dim cdi As New structCompareDefinitionItem
                                For i As Integer = 0 To xmlNodeList.Count - 1
                                    strItemKey = GetElementAttributeValue(xmlNodeList(i), "name")
                                    ' Items without a name attribute are skipped. A repeated name
                                    ' makes Dictionary.Add throw, which lands in the Catch below
                                    ' and stops loading, so items before the duplicate stay and
                                    ' later ones are lost.
                                    If strItemKey.Length > 0 Then
                                        cdi = LoadCompareDefinitionItem(xmlNodeList(i))
                                        TSCompareDef.Add(strItemKey, cdi)
                                    End If
                                Next i
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:LoadCompareDefinitionFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the label attribute of each known header child into TSCompareHeader. A child element
    ''' that is absent leaves its field unchanged, so values from an earlier load survive.
    ''' </summary>
    Private Sub LoadHeaderElement(ByVal root As XmlNode)
        Dim xmlNode = root.SelectSingleNode("engine")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.engine = GetElementAttributeValue(xmlNode, "label")
        End If

        ' An empty engine label falls back to "MOUSE", which LoadCompareDefinitionItem and the
        ' parsers compare against.
        If TSCompareHeader.engine.Length < 1 Then
            TSCompareHeader.engine = "MOUSE"
        End If

        xmlNode = root.SelectSingleNode("basic_TS")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.measured_TS = GetElementAttributeValue(xmlNode, "label")
        End If

        xmlNode = root.SelectSingleNode("compared_TS")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.compared_TS = GetElementAttributeValue(xmlNode, "label")
        End If

        xmlNode = root.SelectSingleNode("sum")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.sum = GetElementAttributeValue(xmlNode, "label")
        End If

        xmlNode = root.SelectSingleNode("max")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.max = GetElementAttributeValue(xmlNode, "label")
        End If

        xmlNode = root.SelectSingleNode("max_time")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.max_time = GetElementAttributeValue(xmlNode, "label")
        End If

        xmlNode = root.SelectSingleNode("deviation")
        If (Not xmlNode Is Nothing) Then
            TSCompareHeader.deviation = GetElementAttributeValue(xmlNode, "label")
        End If
    End Sub

    ''' <summary>
    ''' Builds one definition from an item element, starting from the defaults of New
    ''' structCompareDefinitionItem and overwriting a field only where the attribute is present and
    ''' non-empty.
    ''' </summary>
    Private Function LoadCompareDefinitionItem(ByVal root As XmlNode) As structCompareDefinitionItem
        Dim outItem As New structCompareDefinitionItem

        ' The default series type follows the engine label; an engine other than "MOUSE" or
        ' "EPANET" leaves it at the structure's default. An enum_type attribute below overrides
        ' this.
        If TSCompareHeader.engine.Equals("MOUSE") Then
            outItem.compared_TS_enum_type = enumTSType.MOUSE_LinkDischarge
        ElseIf TSCompareHeader.engine.Equals("EPANET") Then
            outItem.compared_TS_enum_type = enumTSType.EPANET_LinkFlow
        End If

        Dim strTemp As String = String.Empty
        Dim xmlNode = root.SelectSingleNode("compared_TS")
        If (Not xmlNode Is Nothing) Then
            strTemp = GetElementAttributeValue(xmlNode, "name")
            If strTemp.Length > 0 Then
                outItem.compared_TS_name = strTemp
            End If

            strTemp = GetElementAttributeValue(xmlNode, "enum_type")
            If strTemp.Length > 0 Then
                Dim intValue As Integer = 0
                If Integer.TryParse(strTemp, intValue) Then
                    ' Any integer is cast to enumTSType without checking that it names a defined
                    ' member.
                    outItem.compared_TS_enum_type = CType(intValue, enumTSType)
                End If
            End If

            strTemp = GetElementAttributeValue(xmlNode, "position")
            If strTemp.Length > 0 Then
                ' Integer.TryParse sets the field to 0 when it fails, so it is then set to 1; an
                ' absent position attribute leaves the field at its default instead.
                If Not Integer.TryParse(strTemp, outItem.compared_TS_position) Then
                    outItem.compared_TS_position = 1
                End If
            End If
        End If

        xmlNode = root.SelectSingleNode("basic_TS")
        If (Not xmlNode Is Nothing) Then
            strTemp = GetElementAttributeValue(xmlNode, "file_name")
            If strTemp.Length > 0 Then
                outItem.basic_TS_file_name = strTemp
            End If
        End If

        xmlNode = root.SelectSingleNode("event")
        If (Not xmlNode Is Nothing) Then
            strTemp = GetElementAttributeValue(xmlNode, "start")
            If strTemp.Length > 0 Then
                ' Dates are parsed in the current culture, the same way SaveCompareDefinitionFile
                ' writes them with ToString, so a file reads back reliably only under a culture
                ' that accepts that format.
                If Not DateTime.TryParse(strTemp, outItem.event_start) Then
                    outItem.event_start = Date.Now
                End If
            End If

            strTemp = GetElementAttributeValue(xmlNode, "end")
            If strTemp.Length > 0 Then
                ' The end fallback uses event_start as already set above, so this block must stay
                ' after the start block; an unreadable end with start 10:00 gives 11:00.
                If Not DateTime.TryParse(strTemp, outItem.event_end) Then
                    outItem.event_end = outItem.event_start.AddHours(1.0)
                End If
            End If
        End If

        Return outItem
    End Function
    ''' <summary>
    ''' Writes the header and all definitions in the layout LoadCompareDefinitionFile reads,
    ''' replacing any existing file.
    ''' </summary>
    Friend Sub SaveCompareDefinitionFile(ByVal strFileName As String)
        Dim xmlDoc = New XmlDocument()

        'Insert Declaration.
        Dim decl As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", String.Empty)
        ' The declaration's encoding is replaced by the system default encoding name;
        ' XmlDocument.Save uses the declared encoding when writing to a file, so the file is
        ' written in that encoding, not UTF-8.
        decl.Encoding = System.Text.Encoding.Default.HeaderName
        xmlDoc.AppendChild(decl)

        Dim elmRoot As XmlElement = xmlDoc.CreateElement("sellaTia.Bobo.TSCompare")
        xmlDoc.AppendChild(elmRoot)

        Dim elmLevelOne As XmlElement
        elmLevelOne = GetHeaderElement(xmlDoc)
        elmRoot.AppendChild(elmLevelOne)

        elmLevelOne = GetItemsElement(xmlDoc)
        elmRoot.AppendChild(elmLevelOne)

        xmlDoc.Save(strFileName)
    End Sub
    ''' <summary>
    ''' Writes each TSCompareHeader field as the label attribute of its own child, matching the
    ''' names LoadHeaderElement looks for, for example basic_TS holding measured_TS.
    ''' </summary>
    Private Function GetHeaderElement(ByRef xmlDoc As XmlDocument) As XmlElement
        Dim elmLevelZero As XmlElement = xmlDoc.CreateElement("header")

        Dim elmLevelOne As XmlElement

        elmLevelOne = xmlDoc.CreateElement("engine")
        elmLevelOne.SetAttribute("label", TSCompareHeader.engine)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("basic_TS")
        elmLevelOne.SetAttribute("label", TSCompareHeader.measured_TS)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("compared_TS")
        elmLevelOne.SetAttribute("label", TSCompareHeader.compared_TS)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("sum")
        elmLevelOne.SetAttribute("label", TSCompareHeader.sum)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("max")
        elmLevelOne.SetAttribute("label", TSCompareHeader.max)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("max_time")
        elmLevelOne.SetAttribute("label", TSCompareHeader.max_time)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("deviation")
        elmLevelOne.SetAttribute("label", TSCompareHeader.deviation)
        elmLevelZero.AppendChild(elmLevelOne)

        Return elmLevelZero
    End Function
    ''' <summary>
    ''' An empty or missing TSCompareDef gives an empty items element, which the loader accepts
    ''' because it checks HasChildNodes.
    ''' </summary>
    Private Function GetItemsElement(ByRef xmlDoc As XmlDocument) As XmlElement
        Dim elmLevelZero As XmlElement = xmlDoc.CreateElement("items")

        If Not TSCompareDef Is Nothing Then
            Dim elmLevelOne As XmlElement = Nothing

            For Each kvp In TSCompareDef
                elmLevelOne = GetCompareDefinitionItemElement(xmlDoc, kvp.Value)
                ' The dictionary key becomes the item's name attribute, which the loader uses as
                ' the key again on reading.
                elmLevelOne.SetAttribute("name", kvp.Key)
                elmLevelZero.AppendChild(elmLevelOne)
            Next
        End If

        Return elmLevelZero
    End Function
    ''' <summary>
    ''' The series type is written as its integer value so the loader's Integer.TryParse can read it
    ''' back; event dates use the current culture's ToString format.
    ''' </summary>
    Private Function GetCompareDefinitionItemElement(ByRef xmlDoc As XmlDocument,
                                                     ByVal cdi As structCompareDefinitionItem) As XmlElement
        Dim elmLevelZero As XmlElement = xmlDoc.CreateElement("item")

        Dim elmLevelOne As XmlElement

        elmLevelOne = xmlDoc.CreateElement("compared_TS")
        elmLevelOne.SetAttribute("name", cdi.compared_TS_name)
        elmLevelOne.SetAttribute("enum_type", CInt(cdi.compared_TS_enum_type).ToString)
        elmLevelOne.SetAttribute("position", cdi.compared_TS_position.ToString)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("basic_TS")
        elmLevelOne.SetAttribute("file_name", cdi.basic_TS_file_name)
        elmLevelZero.AppendChild(elmLevelOne)

        elmLevelOne = xmlDoc.CreateElement("event")
        elmLevelOne.SetAttribute("start", cdi.event_start.ToString)
        elmLevelOne.SetAttribute("end", cdi.event_end.ToString)
        elmLevelZero.AppendChild(elmLevelOne)

        Return elmLevelZero
    End Function

    ''' <summary>
    ''' For every definition whose basic_TS_file_name names an existing file, reads that file
    ''' through CommonData.OpenFileOfTimeSeries and stores the result under the definition key as a
    ''' two-item list: X values first, Y values second.
    ''' </summary>
    Friend Sub LoadMeasuredData()
        Try
            If (Not TSCompareDef Is Nothing) Then
                If TSCompareDef.Count > 0 Then
                    ' TSDataMeasured is cleared but only created on the first successful read, so
                    ' it stays Nothing when it did not exist before and no file could be read.
                    If (Not TSDataMeasured Is Nothing) Then
                        TSDataMeasured.Clear()
                    End If

                    Dim cdCommonData As New CommonData
                    Dim strSearch As String = String.Empty

                    For Each kvp In TSCompareDef
                        If kvp.Value.basic_TS_file_name.Length > 0 Then
                            If System.IO.File.Exists(kvp.Value.basic_TS_file_name) Then

                                unEdService.StatusValue(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_ts_file"), TSCompareHeader.measured_TS, kvp.Key))
                                unEdService.ProgressValue(0)

                                Dim lstMeasuredX As List(Of Double) = Nothing
                                Dim lstMeasuredY As List(Of Double) = Nothing

                                ' The search text joins engine and compared series name with a
                                ' semicolon, for example "EPANET;L12" for engine "EPANET" and name
                                ' "L12".
                                strSearch = String.Format("{0};{1}", TSCompareHeader.engine, kvp.Value.compared_TS_name)

                                If cdCommonData.OpenFileOfTimeSeries(kvp.Value.basic_TS_file_name, lstMeasuredX, lstMeasuredY, strSearch) Then

                                    If (TSDataMeasured Is Nothing) Then
                                        TSDataMeasured = New Dictionary(Of String, List(Of List(Of Double)))
                                    End If

                                    Dim listofTS As New List(Of List(Of Double)) From {
                                        lstMeasuredX,
                                        lstMeasuredY
                                    }

                                    ' Keys come from TSCompareDef, which cannot hold duplicates,
                                    ' and TSDataMeasured was cleared above, so Add cannot meet an
                                    ' existing key here.
                                    TSDataMeasured.Add(kvp.Key, listofTS)
                                End If

                            End If
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:LoadCompareDefinitionFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads a whole text file and returns True once a parser has produced more than three points,
    ''' leaving them in listOfX and listOfY. Branches are tried in order and the first whose pattern
    ''' matches wins, even if its parser then yields too few points.
    ''' </summary>
    Friend Function OpenFileOfTimeSeries(ByVal sFile As String, ByVal ts_name As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double)) As Boolean
        Try
            Dim oReader As StreamReader = New StreamReader(sFile)
            Dim strFileContent As String = oReader.ReadToEnd()
            oReader.Close()
            oReader.Dispose()

            ' Lines are split on CR LF only; a file with bare LF line ends becomes one line and
            ' fails the four-line check below.
            Dim sArrayFileContext() As String = strFileContent.Split(New String() {vbCrLf}, StringSplitOptions.None)

            If (sArrayFileContext Is Nothing OrElse sArrayFileContext.Length < 4) Then
                Return False
            End If

            ' For engine "EPANET" the named series is searched for first; when that gives more
            ' than three points, the layout checks below are not tried.
            If String.Equals(TSCompareHeader.engine, "EPANET") Then
                GetTimeSeries_EPANET(ts_name, sArrayFileContext, listOfX, listOfY)
            End If

            If Not (listOfX Is Nothing) Then
                If listOfX.Count > 3 Then
                    Return True
                End If
            End If

            'if not return
            Dim sSeperator() As String = New String() {" ", vbTab}

            ' The token counts of the first two lines, split on spaces and tabs with empties
            ' dropped, select the layout. An empty first line gives an empty array, and the later
            ' sFirstLine(0) access then throws into the Catch and returns False.
            Dim sFirstLine() As String = sArrayFileContext(0).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)
            Dim sSecondLine() As String = sArrayFileContext(1).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

            If (sArrayFileContext(0).Contains("]:") AndAlso sArrayFileContext(1).Contains("Time")) Then
                'windows ets with/without header
                GetTimeSeries_WINDOWS_WithOneLineHeader(sArrayFileContext, listOfX, listOfY)

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If
            ElseIf (sFirstLine.Length = 7) AndAlso (sSecondLine.Length = 7) Then
                'mouse
                GetTimeSeries_MOUSE(sArrayFileContext, listOfX, listOfY)

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If

            ElseIf (sFirstLine.Length = 2) AndAlso (sSecondLine.Length = 3) Then
                'windows ets with or without header
                GetTimeSeries_WINDOWS_WithOneLineHeader(sArrayFileContext, listOfX, listOfY)

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If

            ElseIf ((sFirstLine.Length = 3) AndAlso (sSecondLine.Length = 3)) OrElse ((sFirstLine.Length = 4) AndAlso (sSecondLine.Length = 4) AndAlso Not String.Equals(sFirstLine(0), "Time")) Then
                'windows ets with/without header, the time possibly followed by an AM/PM marker
                Dim dblTemp As DateTime
                If DateTime.TryParse(String.Format("{0} {1}", sFirstLine(0), sFirstLine(1)), dblTemp) Then
                    GetTimeSeries_WINDOWS_ETS_NoHeader(sArrayFileContext, listOfX, listOfY)
                Else
                    GetTimeSeries_WINDOWS_WithOneLineHeader(sArrayFileContext, listOfX, listOfY)
                End If

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If

            ElseIf String.Equals(sFirstLine(0), "Time") AndAlso
                    String.Equals(sFirstLine(sFirstLine.Length - 1).Substring(0, 1), "[") AndAlso
                    String.Equals(sFirstLine(sFirstLine.Length - 1).Substring(sFirstLine(sFirstLine.Length - 1).Length - 1, 1), "]") Then

                If sArrayFileContext(2).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 3 Then
                    'windows ets with/without header
                    GetTimeSeries_WINDOWS_WithOneLineHeader(sArrayFileContext, listOfX, listOfY)
                ElseIf sArrayFileContext(2).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 4 Then
                    'DSF0
                    GetTimeSeries_DSF0(sArrayFileContext, listOfX, listOfY)
                End If

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If

            Else
                ' Two fallback layouts: a third line of exactly "==============" marks a header
                ' block with data from the fourth line, and one-token first and second lines with
                ' an integer second line mark a header that states the column count.
                Dim iTemp As Integer = 0
                If sArrayFileContext(2).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 1 AndAlso
                        String.Equals(sArrayFileContext(2).Trim, "==============") Then
                    'windows dfs 0/1/2/3 with header
                    GetTimeSeries_WINDOWS_WithHeader(sArrayFileContext, listOfX, listOfY)
                ElseIf sArrayFileContext(0).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 1 AndAlso
                        sArrayFileContext(1).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 1 AndAlso
                        (sArrayFileContext(2).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 3 OrElse
                         sArrayFileContext(2).Trim.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries).Length = 4) AndAlso
                        Int32.TryParse(sArrayFileContext(1), iTemp) Then
                    'windows ets with header
                    GetTimeSeries_ETS_WithHeader(sArrayFileContext, listOfX, listOfY)
                End If

                If Not (listOfX Is Nothing) Then
                    If listOfX.Count > 3 Then
                        Return True
                    End If
                End If
            End If

            ' A matched layout that gave three points or fewer also ends here with False.
            Return False
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:OpenFileOfTimeSeries", ex, "")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Parses the seven-field layout. The first line is parsed as data unless its first token is
    ''' "YYYY", which marks a header.
    ''' </summary>
    Private Sub GetTimeSeries_MOUSE(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}

            Dim sRowArray() As String = sArray(0).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

            Dim X As Double = 0.0
            Dim Y As Double = 0.0

            If Not String.Equals(sRowArray(0), "YYYY") Then
                If ProcessTextLineOfTimeSeries_MOUSE(sRowArray, X, Y) Then
                    AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                End If
            End If

            Dim i As Integer = sArray.Length - 1
            Dim G As Integer = 0

            For iRow As Integer = 1 To i

                ' Progress is the share of lines done: with 200 lines, i is 199, and row 100 gives
                ' CInt(100 * 100 / 200) = 50.
                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                sRowArray = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                If ProcessTextLineOfTimeSeries_MOUSE(sRowArray, X, Y) Then
                    AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_MOUSE", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Collects the rows of one named link. A three-token row whose first token equals ts_name adds
    ''' a point; after that, two-token rows are taken as further time and value pairs of the same
    ''' link.
    ''' </summary>
    Private Sub GetTimeSeries_EPANET(ByVal ts_name As String, ByVal arrFileLines() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim blnFounded As Boolean = False
            Dim X As Double = 0.0
            Dim Y As Double = 0.0

            Dim i As Integer = arrFileLines.Length - 1
            Dim G As Integer = 0
            Dim strTrimLine As String = String.Empty
            Dim strSpliLine() As String = Nothing

            Dim sSeperator() As String = New String() {" ", vbTab}

            For iRow As Integer = 0 To i

                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                strTrimLine = arrFileLines(iRow).Trim
                If strTrimLine.Length > 0 Then
                    ' Blank lines and lines starting with ";" are skipped.
                    If Not strTrimLine.Substring(0, 1).Equals(";") Then
                        strSpliLine = strTrimLine.Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                        'there are three colums, for every link name one column
                        If strSpliLine.Length = 3 Then
                            If strSpliLine(0).Equals(ts_name) Then
                                blnFounded = True

                                X = CDbl(StringToNumber(strSpliLine(1)))
                                Y = CDbl(StringToNumber(strSpliLine(2)))

                                ' The time column is divided by 24, so X counts days from the
                                ' start rather than an OLE date: a time of 6 gives 0.25.
                                AddValuesTothePointPairList(listOfX, listOfY, X / 24.0, Y)
                            ElseIf blnFounded Then
                                If listOfX.Count > 0 Then
                                    Exit For
                                End If
                            End If

                        ElseIf strSpliLine.Length = 2 Then
                            If blnFounded Then
                                X = CDbl(StringToNumber(strSpliLine(0)))
                                Y = CDbl(StringToNumber(strSpliLine(1)))

                                AddValuesTothePointPairList(listOfX, listOfY, X / 24.0, Y)
                            End If
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_EPANET", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Data is read from the fourth line on, after the three header lines that end with the
    ''' "==============" line checked by OpenFileOfTimeSeries.
    ''' </summary>
    Private Sub GetTimeSeries_WINDOWS_WithHeader(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}

            'line 1
            Dim sRowArray() As String = sArray(0).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

            Dim i As Integer = sArray.Length - 1
            Dim G As Integer = 0
            Dim X As Double = 0.0
            Dim Y As Double = 0.0

            For iRow As Integer = 3 To i

                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                sRowArray = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                If ProcessTextLineOfTimeSeries_WINDOWS_ETS(sRowArray, X, Y) Then
                    AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_WINDOWS_WithHeader", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Skips one header line, or two when the first line contains "]:" and the second contains
    ''' "Time", and reads the rest as date, time and value rows.
    ''' </summary>
    Private Sub GetTimeSeries_WINDOWS_WithOneLineHeader(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}
            Dim iStartLine As Integer = 0

            If sArray(0).Contains("]:") AndAlso sArray(1).Contains("Time") Then
                iStartLine = 1
            End If

            'check the first header line
            Dim sRowArray() As String = sArray(iStartLine).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)
            'check the second time line and the sum at the end of every line, for every column one header line and one column
            iStartLine += 1

            Dim i As Integer = sArray.Length - 1
            Dim G As Integer = 0
            Dim X As Double = 0.0
            Dim Y As Double = 0.0
            For iRow As Integer = iStartLine To i

                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                sRowArray = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                If ProcessTextLineOfTimeSeries_WINDOWS_ETS(sRowArray, X, Y) Then
                    AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_WINDOWS_WithOneLineHeader", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' The second line holds a column count; reading only goes ahead when the file has at least
    ''' that many lines plus two, for example at least five lines for a count of 3.
    ''' </summary>
    Private Sub GetTimeSeries_ETS_WithHeader(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}
            'check the first header line
            Dim sRowArray() As String = sArray(0).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

            Dim I As Integer = sArray.Length - 1
            Dim G As Integer = 0
            Dim iColumns As Integer = 0

            'check result values colums
            If Integer.TryParse(sArray(1), iColumns) Then
                If iColumns + 2 <= sArray.Length Then

                    Dim X As Double = 0.0
                    Dim Y As Double = 0.0

                    ' Rows are read from the third line on; rows that do not have three or four
                    ' fields are dropped by ProcessTextLineOfTimeSeries_WINDOWS_ETS.
                    For iRow As Integer = 2 To I
                        G = CInt(100 * iRow / (I + 1))
                        unEdService.ProgressValue(G)

                        sRowArray = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                        If ProcessTextLineOfTimeSeries_WINDOWS_ETS(sRowArray, X, Y) Then
                            AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_ETS_WithHeader", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Every line, the first included, is read as a data row, since OpenFileOfTimeSeries has
    ''' already found that the first line holds a date and time.
    ''' </summary>
    Private Sub GetTimeSeries_WINDOWS_ETS_NoHeader(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}
            Dim i As Integer = sArray.Length - 1
            Dim G As Integer = 0
            Dim X As Double = 0.0
            Dim Y As Double = 0.0

            For iRow As Integer = 0 To i
                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                Dim sa() As String = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                If ProcessTextLineOfTimeSeries_WINDOWS_ETS(sa, X, Y) Then
                    AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_WINDOWS_ETS_NoHeader", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Skips the header line and takes four-field rows only; the third field is not used.
    ''' </summary>
    Private Sub GetTimeSeries_DSF0(ByVal sArray() As String, ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double))
        Try
            'reinitialise
            listOfX = New List(Of Double)
            listOfY = New List(Of Double)

            Dim sSeperator() As String = New String() {" ", vbTab}
            Dim sRowArray() As String = sArray(0).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

            Dim i As Integer = sArray.Length - 1
            Dim G As Integer = 0
            Dim X As Double = 0.0
            Dim Y As Double = 0.0

            Dim dtTemp As Date
            For iRow As Integer = 1 To i
                G = CInt(100 * iRow / (i + 1))
                unEdService.ProgressValue(G)

                sRowArray = sArray(iRow).Split(sSeperator, StringSplitOptions.RemoveEmptyEntries)

                ' Fields 0 and 1 form the date and time, and field 3 is the value.
                If sRowArray.Length = 4 AndAlso Date.TryParse(String.Format("{0} {1}", sRowArray(0), sRowArray(1)), dtTemp) Then
                    ' X is an OLE Automation date, whole days since 30 December 1899 plus the time
                    ' of day as a fraction.
                    X = dtTemp.ToOADate
                    If Double.TryParse(StringToNumber(sRowArray(3)), Y) Then
                        AddValuesTothePointPairList(listOfX, listOfY, X, Y)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:GetTimeSeries_DSF0", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Keeps X strictly rising: a point is appended only when its X is above the last one. For an
    ''' equal X the larger Y is kept, and an X below the last is dropped. With last point (1.0, 5),
    ''' adding (1.0, 7) makes it (1.0, 7), and then (0.5, 9) is ignored.
    ''' </summary>
    Private Sub AddValuesTothePointPairList(ByRef listOfX As List(Of Double), ByRef listOfY As List(Of Double), ByVal x As Double, ByVal y As Double)
        If listOfX.Count = 0 Then
            listOfX.Add(x)
            listOfY.Add(y)
            Exit Sub
        End If

        Dim I As Integer = listOfX.Count - 1
        If listOfX(I) < x Then
            listOfX.Add(x)
            listOfY.Add(y)
        ElseIf listOfX(I) = x AndAlso listOfY(I) < y Then
            listOfY(I) = y
        End If
    End Sub
    ''' <summary>
    ''' Fields that are not integers are replaced by the matching part of the current date and time,
    ''' so a header token such as "MM" becomes the current month. Out-of-range parts, such as month
    ''' 13, make the DateTime constructor throw, which is logged and returns False.
    ''' </summary>
    Private Function ProcessTextLineOfTimeSeries_MOUSE(ByVal sRowArray() As String, ByRef x As Double, ByRef y As Double) As Boolean
        Try
            If (sRowArray.Length = 7) Then
                Dim i As Integer
                If Not Integer.TryParse(sRowArray(0), i) Then
                    i = Date.Now.Year
                End If

                Dim m As Integer
                If Not Integer.TryParse(sRowArray(1), m) Then
                    m = Date.Now.Month
                End If

                Dim d As Integer
                If Not Integer.TryParse(sRowArray(2), d) Then
                    d = Date.Now.Day
                End If

                Dim h As Integer
                If Not Integer.TryParse(sRowArray(3), h) Then
                    h = Date.Now.Hour
                End If

                Dim n As Integer
                If Not Integer.TryParse(sRowArray(4), n) Then
                    n = Date.Now.Minute
                End If

                Dim s As Integer
                If Not Integer.TryParse(sRowArray(5), s) Then
                    s = Date.Now.Second
                End If

                x = (New DateTime(i, m, d, h, n, s)).ToOADate
                If Double.TryParse(StringToNumber(sRowArray(6)), y) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:ProcessTextLineOfTimeSeries_MOUSE", ex, "")
        End Try
        Return False
    End Function
    Private Function ProcessTextLineOfTimeSeries_WINDOWS_ETS(ByVal sRowArray() As String, ByRef x As Double, ByRef y As Double) As Boolean
        Try
            If (sRowArray.Length = 3) OrElse (sRowArray.Length = 4) Then
                Dim dtmTemp As DateTime
                ' Date and time, and an AM/PM marker where one follows the time, are joined with
                ' spaces and parsed in the current culture. The value, the last field, goes through
                ' StringToNumber first.
                If Date.TryParse(String.Join(" ", sRowArray, 0, sRowArray.Length - 1), dtmTemp) Then
                    x = dtmTemp.ToOADate
                    ' x has already been set when the value fails to parse; the False return tells
                    ' callers not to use it.
                    If Double.TryParse(StringToNumber(sRowArray(sRowArray.Length - 1)), y) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOTimeSeries:ProcessTextLineOfTimeSeries_WINDOWS_ETS", ex, "")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns offsets in days for NoOfSteps steps: start 3600, step 1800 and 3 steps give 3600,
    ''' 5400 and 7200 seconds, that is 0.041666…, 0.0625 and 0.083333… days. A step count or step
    ''' size of zero or less returns Nothing.
    ''' </summary>
    Friend Function GetListOfTimeSpans(ByVal TimeStart_InSeconds As Integer, ByVal TimeStep_InSeconds As Integer, ByVal NoOfSteps As Integer) As List(Of Double)
        If (NoOfSteps > 0) AndAlso (TimeStep_InSeconds > 0) Then
            Dim lstTimeSpan As New List(Of Double)

            Dim dblValue As Double = 0.0
            For i As Integer = 1 To NoOfSteps
                dblValue = (TimeStart_InSeconds + (i - 1) * TimeStep_InSeconds) / (60.0 * 60.0 * 24.0)
                lstTimeSpan.Add(dblValue)
            Next

            Return lstTimeSpan
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Same offsets as GetListOfTimeSpans, each added to DateStart; when DateStart is an OLE
    ''' Automation date, the results are OLE dates too.
    ''' </summary>
    Friend Function GetListOfTimeDate(ByVal DateStart As Double, ByVal TimeStart_InSeconds As Integer, ByVal TimeStep_InSeconds As Integer, ByVal NoOfSteps As Integer) As List(Of Double)
        If (NoOfSteps > 0) AndAlso (TimeStep_InSeconds > 0) Then
            Dim lstTimeSpan As New List(Of Double)

            Dim dblValue As Double = 0.0
            For i As Integer = 1 To NoOfSteps
                dblValue = (TimeStart_InSeconds + (i - 1) * TimeStep_InSeconds) / (60.0 * 60.0 * 24.0)
                lstTimeSpan.Add(DateStart + dblValue)
            Next

            Return lstTimeSpan
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing rather than an empty list for a Nothing or empty input.
    ''' </summary>
    Friend Function ConvertToDoubles(ByVal ListOfSingles As List(Of Single)) As List(Of Double)
        If ((Not ListOfSingles Is Nothing) AndAlso ListOfSingles.Count > 0) Then
            Dim lstD As New List(Of Double)

            For i As Integer = 0 To ListOfSingles.Count - 1
                lstD.Add(CDbl(ListOfSingles(i)))
            Next

            Return lstD
        End If

        Return Nothing
    End Function

    Friend Sub OpenMouseFileForTSCompare(ByVal strFileName As String)
    End Sub
    ''' <summary>
    ''' Maps each definition key to the 1-based index of the matching item in dhiTSObject, and
    ''' writes every item's name and type to a temporary text file that is then opened. Members of
    ''' dhiTSObject are reached through late binding on Object.
    ''' </summary>
    Private Sub FillDictOfIndexes(ByRef dhiTSObject As Object, ByRef dictOfTSIndexes As Dictionary(Of String, Integer))
        If (dictOfTSIndexes Is Nothing) Then
            dictOfTSIndexes = New Dictionary(Of String, Integer)
        Else
            dictOfTSIndexes.Clear()
        End If


        Dim dictComparedName As New Dictionary(Of String, String)
        If (TSCompareDef IsNot Nothing) Then
            For Each kvp In TSCompareDef
                ' The reverse map is keyed by compared_TS_name, so two definitions with the same
                ' compared name make Add throw here.
                dictComparedName.Add(kvp.Value.compared_TS_name, kvp.Key)
            Next
        End If


        Dim strTSName As String = String.Empty
        Dim dictNames = New Dictionary(Of String, Integer)
        Dim iItemCount = CInt(dhiTSObject.Count)

        Dim i_proz As Integer = 0
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Name" & vbTab & "Type")
        For iItem = 1 To iItemCount

            ' The percentage is sent to unEdService only when it changes, not for every item; a
            ' count of zero skips the loop entirely, so the division is never reached.
            If CInt(100 * iItem / iItemCount) <> i_proz Then
                i_proz = CInt(100 * iItem / iItemCount)
                unEdService.ProgressValue(i_proz)
            End If

            ' When TSCompareDef is Nothing, the reverse map is empty, so this test fails and
            ' TSCompareDef.Item is never reached.
            If dictComparedName.ContainsKey(dhiTSObject.Item(iItem).Name) Then
                strTSName = dictComparedName(dhiTSObject.Item(iItem).Name)

                If dhiTSObject.Item(iItem).EumType = TSCompareDef.Item(strTSName).compared_TS_enum_type Then
                    If dictNames.ContainsKey(strTSName) Then
                        'a second, third and so on item
                        dictNames(strTSName) += 1
                    Else
                        'an item
                        dictNames.Add(strTSName, 1)
                    End If

                    'add to the dictionary only if the same name and if the named position is reached
                    If (Not dictOfTSIndexes.ContainsKey(strTSName)) AndAlso (dictNames(strTSName) = TSCompareDef.Item(strTSName).compared_TS_position) Then
                        dictOfTSIndexes.Add(strTSName, iItem)
                    End If
                End If
            End If


            ' Types 1, 2 and 17 are written with the labels shown; any other type is written as
            ' its number.
            If dhiTSObject.Item(iItem).EumType = 1 Then
                sb.AppendLine(String.Format("{0}{1}WaterLevel", dhiTSObject.Item(iItem).Name, vbTab))
            ElseIf dhiTSObject.Item(iItem).EumType = 2 Then
                sb.AppendLine(String.Format("{0}{1}Discharge", dhiTSObject.Item(iItem).Name, vbTab))
            ElseIf dhiTSObject.Item(iItem).EumType = 17 Then
                sb.AppendLine(String.Format("{0}{1}Velocity", dhiTSObject.Item(iItem).Name, vbTab))
            Else
                sb.AppendLine(String.Format("{0}{1}{2}", dhiTSObject.Item(iItem).Name, vbTab, dhiTSObject.Item(iItem).EumType))
            End If
        Next

        ' The listing always goes to the same file name in the temporary folder and replaces any
        ' earlier listing.
        Dim strFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "dhiTSObjectItemNames.txt")
        Dim writer As New System.IO.StreamWriter(strFile, False)
        writer.Write(sb.ToString)
        writer.Close()

        ' Starting a process with a file path opens it with the program the system associates with
        ' .txt files.
        Diagnostics.Process.Start(strFile)
    End Sub

#End Region

End Module
