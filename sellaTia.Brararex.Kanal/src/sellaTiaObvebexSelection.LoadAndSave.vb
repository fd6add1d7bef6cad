' Reads and writes named selections of network features for this form. Loading takes either a
' line-based profile file of PIPE entries, each naming the two end nodes of a pipe, or an XML
' document that lists feature IDs per table. Both loaders can first register the selection name as
' a c_stoka row, and they stop before reading when an enabled row of that name already exists.
' SaveSelection chooses by radio button between one file per sewer, a by-unique-value export, and
' a single file of the features currently selected. The XML writers share
' CreateSelectionListElement, so they produce the root and item/unedid layout that the XML loader
' reads; failures inside the Try-wrapped methods go to GlobalWriteError instead of being thrown.
Imports ZedGraph
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports sellaTia.LongProfile
Imports System.Runtime.InteropServices
Imports HydraVyp.Profile

Partial Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads an LPF-style profile. For each PIPE line it looks for an enabled k_usek pipe joining
    ''' the two named k_uzel nodes, trying the stated direction first and then the reverse, and
    ''' writes strSelectionName into field_name of the first match. Only that field value is
    ''' changed. The column must already exist in k_usek, because writing to a missing column raises
    ''' an error that the Catch logs.
    ''' </summary>
    Private Sub LoadDataSelection_LPF(ByVal strFileName As String, ByVal strSelectionName As String, ByVal field_name As String, ByVal set_selected As Boolean, ByVal set_as_sewer As Boolean)
        Try
            ' a_set_selected gates the whole file read. It turns False only when an enabled
            ' c_stoka row already carries this name, so an existing enabled sewer is not
            ' overwritten.
            Dim a_set_selected As Boolean = True
            Dim m_node = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim m_pipe = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            If set_as_sewer Then
                ' Single quotes are doubled so that a name containing an apostrophe stays a valid
                ' DataTable.Select literal. When several rows match, only the first one is
                ' examined.
                Dim dtRows As DataRow() = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Select(String.Format("nazev='{0}'", strSelectionName.Replace("'", "''")))
                If dtRows.Length > 0 Then
                    If CBool(dtRows(0)("ENABLED")) Then
                        Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sewer_pipeline_already_exists"), strSelectionName),
                                                      sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"),
                                                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        a_set_selected = False
                    Else
                        ' A disabled row with the same name is reused by enabling it again, so no
                        ' duplicate name is added.
                        dtRows(0)("ENABLED") = True
                    End If
                Else
                    ' With no row of that name, a new c_stoka row is added, and the selection name
                    ' fills both nazev and popis.
                    Dim data As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    data.Add("nazev", strSelectionName)
                    data.Add("popis", strSelectionName)
                    sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").RowAdd(data)
                End If
            End If
            If a_set_selected Then
                ' The reader detects a byte order mark when one is present and otherwise falls
                ' back to the system default code page, the same encoding the writers below use.
                Dim s As New IO.StreamReader(strFileName, System.Text.Encoding.Default, True)
                Dim c_txt = s.ReadToEnd
                s.Close()
                s.Dispose()

                ' Lines are split on CRLF, bare LF or bare CR line ends. A trailing newline leaves
                ' an empty last entry, which the length check skips.
                Dim a_lines() As String = (System.Text.RegularExpressions.Regex.Split(c_txt, "\r\n|\n|\r"))
                Dim arrValueOfLine As String() = Nothing

                ' Splitting on both "=" and "," with empty entries removed turns PIPE = 'N1',
                ' 'N2', 1 into "PIPE ", " 'N1'", " 'N2'" and " 1". Index 0 is the keyword and
                ' indexes 1 and 2 are the quoted node IDs, which matches the lines SaveSewer_LPF
                ' writes.
                Dim lineDelimiters As String() = {"=", ","}
                ' a_count is the last index, not the number of lines, which is why the loop runs
                ' To a_count and the progress divides by a_count + 1.
                Dim a_count As Integer = a_lines.Length - 1
                Dim m_up_node As String
                Dim m_down_node As String
                Dim m_pipes As List(Of IFeature) = Nothing
                Dim g_progress As Integer = 0
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(g_progress)
                For s_index As Integer = 0 To a_count
                    ' "/" is floating division and the assignment to Integer rounds to nearest.
                    ' With 3 lines the loop reports 0, 33 and 67, and with 50 lines it reports 0,
                    ' 2 … 98. The loop itself never reports 100.
                    g_progress = ((100 * s_index) / (a_count + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(g_progress)
                    If a_lines(s_index).Length > 0 Then
                        arrValueOfLine = a_lines(s_index).Split(lineDelimiters, StringSplitOptions.RemoveEmptyEntries)
                        If arrValueOfLine.Length > 0 Then
                            ' The keyword match is exact and case-sensitive after trimming, so
                            ' header lines such as [Profile] and the EndSect lines fall through
                            ' without effect.
                            If String.Equals(arrValueOfLine(0).Trim, "PIPE") Then
                                m_up_node = arrValueOfLine(1).Trim
                                ' Substring(1, Length - 2) drops the first and last characters,
                                ' the quotes, so "'N1'" becomes "N1". A PIPE line with fewer than
                                ' three tokens, or a token shorter than two characters, throws
                                ' here, and the Catch then ends the whole load at that line.
                                m_up_node = m_up_node.Substring(1, m_up_node.Length - 2)
                                m_down_node = arrValueOfLine(2).Trim
                                m_down_node = m_down_node.Substring(1, m_down_node.Length - 2)
                                ' Both nodes must exist in k_uzel, otherwise the line is skipped
                                ' without any message.
                                If m_node.Feature(m_up_node) IsNot Nothing AndAlso m_node.Feature(m_down_node) IsNot Nothing Then
                                    m_pipes = m_pipe.SelectFeatures(String.Format("ENABLED=True and FROM_FEATURE_ID='{0}' and TO_FEATURE_ID='{1}'", m_up_node, m_down_node))
                                    If m_pipes.Count < 1 Then
                                        ' A listed pair may run against the pipe's stored
                                        ' direction, so the reversed pair is queried when the
                                        ' forward query finds nothing.
                                        m_pipes = m_pipe.SelectFeatures(String.Format("ENABLED=True and FROM_FEATURE_ID='{0}' and TO_FEATURE_ID='{1}'", m_down_node, m_up_node))
                                    End If
                                    If m_pipes.Count > 0 Then
                                        ' When several enabled pipes join the same two nodes, only
                                        ' the first returned pipe receives the name.
                                        m_pipes(0).DataRow(field_name) = strSelectionName
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any error, including a missing file, ends the load and is logged. The c_stoka change
            ' and the pipe values already written before the error remain in place.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:LoadDataSelection_MUS", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a sellaTiaSelection file. Each child element names a table and holds item elements
    ''' whose unedid attribute is a sellaTiaID. Matching features are selected when set_selected is
    ''' true, and they get strSelectionName in field_name when field_name is not empty. Selected is
    ''' only ever set to True, so earlier selections are kept. The c_stoka handling is the same as
    ''' in LoadDataSelection_LPF.
    ''' </summary>
    Private Sub LoadDataSelection_XML(ByVal strFileName As String, ByVal strSelectionName As String, ByVal field_name As String, ByVal set_selected As Boolean, ByVal set_as_sewer As Boolean)
        Try
            Dim a_set_selected As Boolean = True
            If set_as_sewer Then
                Dim dtRows As DataRow() = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Select(String.Format("nazev='{0}'", strSelectionName.Replace("'", "''")))
                If dtRows.Length > 0 Then
                    If CBool(dtRows(0)("ENABLED")) Then
                        Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sewer_pipeline_already_exists"), strSelectionName),
                                                      sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"),
                                                      MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        a_set_selected = False
                    Else
                        dtRows(0)("ENABLED") = True
                    End If
                Else
                    Dim data As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                    data.Add("nazev", strSelectionName)
                    data.Add("popis", strSelectionName)
                    sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").RowAdd(data)
                End If
            End If
            If a_set_selected Then
                Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
                ' Load throws on a missing or malformed file. The Catch logs it after the c_stoka
                ' row has already been added or enabled.
                xmlDoc.Load(strFileName)
                Dim xmlNode As Xml.XmlNode = xmlDoc.DocumentElement
                ' The root name check is case-sensitive. A wrong root only shows a message and
                ' returns normally.
                If Not String.Equals(xmlNode.Name, "sellaTiaSelection") Then
                    Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_file_not_contain_selection_definition"), strFileName & vbCrLf),
                                                  sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"),
                                                  Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
                Else
                    If xmlNode.HasChildNodes() Then
                        Dim tName As String = String.Empty
                        Dim strName As String = String.Empty
                        Dim xNodes As Xml.XmlNodeList = Nothing
                        For c1 As Integer = 0 To xmlNode.ChildNodes.Count - 1
                            strName = xmlNode.ChildNodes(c1).Name
                            ' Child nodes whose name is not a key in Tables are skipped, so a file
                            ' may mention tables that this model does not have.
                            If strName.Length > 0 AndAlso sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(strName) Then
                                ' A missing field_name column is added through GetNewColumn as a
                                ' string column with 50 passed as its size, before any value is
                                ' written. The assignment below therefore finds the column in
                                ' every table the file names.
                                If field_name.Length > 0 AndAlso Not sellaTiaObvebexMain.sellaTiaService.Table(strName).DataTable.Columns.Contains(field_name) Then
                                    sellaTiaObvebexMain.sellaTiaService.Table(strName).DataTable.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of String)(field_name, field_name, 50))
                                End If
                                ' SelectNodes("item") matches only direct item children of the
                                ' table element.
                                xNodes = xmlNode.ChildNodes(c1).SelectNodes("item")
                                If xNodes.Count > 0 Then
                                    For c2 As Integer = 0 To xNodes.Count - 1
                                        tName = sellaTiaObvebexSXML.GetElementAttributeValue(xNodes.Item(c2), "unedid")
                                        ' Items with an empty or missing unedid, or an ID that is
                                        ' not in the table, are skipped.
                                        If tName.Length > 0 AndAlso sellaTiaObvebexMain.sellaTiaService.Table(strName).Feature(tName) IsNot Nothing Then
                                            If set_selected Then
                                                sellaTiaObvebexMain.sellaTiaService.Table(strName).Feature(tName).Selected = True
                                            End If
                                            If field_name.Length > 0 Then
                                                sellaTiaObvebexMain.sellaTiaService.Table(strName).Feature(tName).DataRow(field_name) = strSelectionName
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:LoadDataSelection_XML", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' In sewer mode one file is written per enabled sewer, and the path picked in the dialogue
    ''' only supplies the folder and the extension. Otherwise the chosen file is deleted first and
    ''' written as XML or MUS depending on the extension, compared without case. Any other extension
    ''' writes nothing and leaves an existing file as it is.
    ''' </summary>
    Private Sub SaveSelection()
        Try
            Dim strFileName As String = String.Empty
            Dim fi As IO.FileInfo = Nothing
            If rbSaveSelectionSewer.Checked Then
                strFileName = sellaTiaObvebexMain.ShowSaveFileDialogue(2, "sewer name", True)
                SaveSewerDefinition(My.Computer.FileSystem.GetFileInfo(strFileName))
            ElseIf rbSaveSelectionByUniqueValue.Checked Then
                strFileName = sellaTiaObvebexMain.ShowSaveFileDialogue(2, cbSaveSelectionByUniqueValue_Tables.SelectedItem.ToString, True)
                SaveSelectionByUniqueValue(strFileName)
            Else
                strFileName = sellaTiaObvebexMain.ShowSaveFileDialogue(1, "", True)
                Dim strExtension As String = IO.Path.GetExtension(strFileName).ToUpper
                ' The extension test here uses the same .XML and .MUS pair as the branches below,
                ' so a file with any other extension is never deleted.
                If My.Computer.FileSystem.FileExists(strFileName) AndAlso (strExtension = ".XML" OrElse strExtension = ".MUS") Then
                    My.Computer.FileSystem.DeleteFile(strFileName)
                End If
                fi = My.Computer.FileSystem.GetFileInfo(strFileName)
                If String.Equals(fi.Extension.ToUpper, ".XML") Then
                    ' When none of the four table radio buttons is checked, nothing is written,
                    ' even though an existing file of that name has already been deleted.
                    If rbSaveSelectionUzel.Checked Then
                        SaveSelection_XML(strFileName, {"k_uzel"})
                    ElseIf rbSaveSelectionUsek.Checked Then
                        SaveSelection_XML(strFileName, {"k_usek"})
                    ElseIf rbSaveSelectionPovodi.Checked Then
                        SaveSelection_XML(strFileName, {"povodi"})
                    ElseIf rbSaveSelectionAll.Checked Then
                        SaveSelection_XML(strFileName, {"k_uzel", "k_usek", "k_cerpadlo", "k_preliv", "k_otvor", "povodi", "uzlovy_vtok"})
                    End If
                ElseIf String.Equals(fi.Extension.ToUpper, ".MUS") Then
                    If rbSaveSelectionUzel.Checked Then
                        SaveSelection_MUS(strFileName, {"k_uzel"})
                    ElseIf rbSaveSelectionUsek.Checked Then
                        SaveSelection_MUS(strFileName, {"k_usek"})
                    ElseIf rbSaveSelectionPovodi.Checked Then
                        SaveSelection_MUS(strFileName, {"povodi"})
                    ElseIf rbSaveSelectionAll.Checked Then
                        ' This order differs from the XML list: link-type tables come first, and
                        ' uzlovy_vtok, povodi and k_uzel come last. The MUS writer emits its
                        ' sections in array order, so this array fixes the section order of the
                        ' file.
                        SaveSelection_MUS(strFileName, {"k_usek", "k_preliv", "k_otvor", "k_cerpadlo", "uzlovy_vtok", "povodi", "k_uzel"})
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one file for each enabled c_stoka row whose nazev is not null or blank. Each file is
    ''' named after the sewer, placed in the chosen folder with the chosen extension, and written by
    ''' the XML, LPF or MUS writer picked by that extension. Progress runs between StartProgress and
    ''' EndProgress, bracketed by two status messages. With no enabled rows, nothing is written and
    ''' neither status message appears.
    ''' </summary>
    Private Sub SaveSewerDefinition(ByVal fi As IO.FileInfo)
        Try
            ' Sorting by nazev ascending fixes the order in which files are written and in which
            ' progress advances.
            Dim dtRows As DataRow() = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Select("ENABLED=True", "nazev asc")
            If dtRows.Length > 0 Then
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_saving_sewer_pipelines_definition"))
                sellaTiaObvebexMain.sellaTiaService.StartProgress()
                Dim strFileName As String = String.Empty
                Dim sewerName As String = String.Empty
                Dim g_progress As Integer = 0
                Dim last_row_index As Integer = dtRows.Length - 1
                For r As Integer = 0 To last_row_index
                    ' With 4 sewers, progress reports 0, 25, 50 and 75 before EndProgress.
                    g_progress = ((100 * r) / (last_row_index + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(g_progress)
                    ' Rows with a null nazev are skipped, and so are names that are empty after
                    ' trimming.
                    If dtRows(r)("nazev").GetType IsNot GetType(DBNull) Then
                        sewerName = dtRows(r)("nazev").ToString.Trim
                        If sewerName.Length > 0 Then
                            ' A sewer named A with a chosen file of x.lpf yields A.lpf in the same
                            ' folder. The Try wraps the whole loop, so one failing sewer stops the
                            ' remaining ones and skips EndProgress.
                            strFileName = My.Computer.FileSystem.CombinePath(fi.DirectoryName, String.Concat(sewerName, fi.Extension))
                            If My.Computer.FileSystem.FileExists(strFileName) Then
                                ' The old file is deleted whatever the extension, including an
                                ' extension that none of the three branches writes.
                                My.Computer.FileSystem.DeleteFile(strFileName)
                            End If
                            If String.Equals(fi.Extension.ToUpper, ".XML") Then
                                SaveSewer_XML(strFileName, sewerName)
                            ElseIf String.Equals(fi.Extension.ToUpper, ".LPF") Then
                                SaveSewer_LPF(strFileName, sewerName)
                            ElseIf String.Equals(fi.Extension.ToUpper, ".MUS") Then
                                SaveSewer_MUS(strFileName, sewerName)
                            End If
                        End If
                    End If
                Next
                sellaTiaObvebexMain.sellaTiaService.EndProgress()
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_sewer_pipelines_definition_saved"))
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSewerDefinition", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the sellaTiaSelection layout that LoadDataSelection_XML reads, with one element for
    ''' each "kanal" line-system layer that has pipes in this sewer.
    ''' </summary>
    Private Sub SaveSewer_XML(ByVal strFileName As String, ByVal c_stoka As String)
        Try
            ' The layers are the line-system tables of "kanal". The returned pipes keep the
            ' query's order inside each layer's element.
            Dim list_of_pipe_layers = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
            Dim list_of_selected_pipes = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(list_of_pipe_layers,
                                                                                                           String.Format("ENABLED=True and c_stoka='{0}'",
                                                                                                                         c_stoka.Replace("'", "''")))
            If list_of_selected_pipes IsNot Nothing Then
                Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
                Dim xmlProcesingInstruction = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
                ' XmlDocument.Save writes with the encoding named in the declaration, so the file
                ' uses the system default code page, like the text writers here.
                xmlProcesingInstruction.Encoding = System.Text.Encoding.Default.HeaderName
                xmlDoc.AppendChild(xmlProcesingInstruction)
                Dim xmlRoot = xmlDoc.CreateElement("sellaTiaSelection")
                xmlDoc.AppendChild(xmlRoot)
                Dim xmlNode As Xml.XmlElement = Nothing
                Dim list_of_id As List(Of String) = Nothing
                Dim layer_name As String = String.Empty
                For table_index As Integer = 0 To list_of_pipe_layers.Count - 1
                    layer_name = list_of_pipe_layers(table_index)
                    ' Filtering by the parent table's name splits the combined pipe list back into
                    ' per-layer ID lists, in their original order.
                    list_of_id = (From f In list_of_selected_pipes Where f.Parent.Name = layer_name Select f.sellaTiaID).ToList
                    If list_of_id IsNot Nothing AndAlso list_of_id.Count > 0 Then
                        xmlNode = CreateSelectionListElement(xmlDoc, list_of_pipe_layers(table_index), list_of_id)
                        xmlRoot.AppendChild(xmlNode)
                    End If
                Next
                ' The document is saved even when no layer had pipes, which leaves a file holding
                ' only the root element.
                xmlDoc.Save(strFileName)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSewer_LPF", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the profile that LoadDataSelection_LPF reads: a [LongProfiles] and [Profile] header,
    ''' one PIPE line per enabled k_usek pipe of the sewer with its upstream and downstream node IDs
    ''' in quotes and a trailing 1, then two EndSect lines. Only k_usek is queried, unlike the XML
    ''' and MUS sewer writers. An empty result writes nothing, and since SaveSewerDefinition has
    ''' already deleted the old file, no file is left.
    ''' </summary>
    Private Sub SaveSewer_LPF(ByVal strFileName As String, ByVal c_stoka As String)
        Try
            Dim list_of_selected_pipes As List(Of IFeature) = sellaTiaObvebexLongitudinalSection.GetTableFeaturesByQueryInTheRightOrder("k_usek",
                                                                                                                                 String.Format("ENABLED=True and c_stoka='{0}'",
                                                                                                                                               c_stoka.Replace("'", "''")))
            If list_of_selected_pipes IsNot Nothing AndAlso list_of_selected_pipes.Count > 0 Then
                ' Using closes the file even when a node lookup throws partway through. The False
                ' argument overwrites rather than appends.
                Using sw As IO.StreamWriter = New IO.StreamWriter(strFileName, False, System.Text.Encoding.Default)
                    sw.WriteLine("[LongProfiles]")
                    sw.WriteLine("[Profile]")
                    For f_index As Integer = 0 To list_of_selected_pipes.Count - 1
                        ' Each line takes its node IDs from the pipe's upstream and downstream
                        ' nodes, not from the order of the pipe list, so pipe direction decides
                        ' which ID comes first.
                        sw.WriteLine(String.Format("PIPE = '{0}', '{1}', 1",
                                                   sellaTiaObvebexAttributes.GetPipeUpstreamNode(list_of_selected_pipes(f_index)).sellaTiaID,
                                                   sellaTiaObvebexAttributes.GetPipeDownstreamNode(list_of_selected_pipes(f_index)).sellaTiaID))
                    Next
                    sw.WriteLine("EndSect   // Profile")
                    sw.WriteLine("EndSect   // LongProfiles")
                    sw.Flush()
                End Using
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSewer_LPF", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes sections headed msm_Link, msm_Pump, msm_Weir or msm_Orifice, each followed by one
    ''' sellaTiaID per line, in list_of_pipe_layers order.
    ''' </summary>
    Private Sub SaveSewer_MUS(ByVal strFileName As String, ByVal c_stoka As String)
        Try
            Dim list_of_pipe_layers = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
            Dim list_of_selected_pipes = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(list_of_pipe_layers,
                                                                                                           String.Format("ENABLED=True and c_stoka='{0}'",
                                                                                                                         c_stoka.Replace("'", "''")))
            If list_of_selected_pipes IsNot Nothing Then
                Dim sw As IO.StreamWriter = New IO.StreamWriter(strFileName, False, System.Text.Encoding.Default)
                Dim list_of_id As IEnumerable(Of String) = Nothing
                Dim layer_name As String = String.Empty
                For table_index As Integer = 0 To list_of_pipe_layers.Count - 1
                    layer_name = list_of_pipe_layers(table_index)
                    ' The query is lazy. Count and each indexed read run the filter over
                    ' list_of_selected_pipes again.
                    list_of_id = (From f In list_of_selected_pipes Where f.Parent.Name = layer_name Select f.sellaTiaID)
                    If list_of_id IsNot Nothing AndAlso list_of_id.Count > 0 Then
                        ' A layer name other than these four writes its IDs with no header line of
                        ' its own.
                        Select Case layer_name
                            Case "k_usek"
                                ' The blank separator depends on the table index, not on whether
                                ' anything was written earlier. If the layer at index 0 has no
                                ' pipes, the first written section is still preceded by an empty
                                ' line.
                                If table_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Link")
                            Case "k_cerpadlo"
                                If table_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Pump")
                            Case "k_preliv"
                                If table_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Weir")
                            Case "k_otvor"
                                If table_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Orifice")
                        End Select
                        For l_index As Integer = 0 To list_of_id.Count - 1
                            sw.WriteLine(list_of_id(l_index))
                        Next
                    End If
                Next
                sw.Flush()
                sw.Close()
                sw.Dispose()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSewer_MUS", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one MUS section per table in table_name order: a header line, then one sellaTiaID per
    ''' line for enabled, selected features. Tables with nothing selected write no section.
    ''' </summary>
    Private Sub SaveSelection_MUS(ByVal strFileName As String, ByVal table_name() As String)
        Try
            Dim sw As IO.StreamWriter = New IO.StreamWriter(strFileName, False, System.Text.Encoding.Default)
            Dim list_of_id As List(Of String) = Nothing
            Dim writeOK As Boolean = True
            For t_index As Integer = 0 To table_name.Length - 1
                ' uzlovy_vtok is gathered by walking Features and testing Enabled and Selected
                ' directly, rather than through SelectObjectIDs, and is written under the
                ' ms_LALoadAlloc header.
                If String.Equals(table_name(t_index), "uzlovy_vtok") Then
                    ' list_of_id carries over from the previous table. Without this reset, a table
                    ' with nothing selected would write the previous table's IDs again under
                    ' ms_LALoadAlloc.
                    list_of_id = Nothing
                    For f_index As Integer = 0 To sellaTiaObvebexMain.sellaTiaService.Table(table_name(t_index)).Features.Count - 1
                        Dim tmp_feat = sellaTiaObvebexMain.sellaTiaService.Table(table_name(t_index)).Features(f_index)
                        If tmp_feat.Enabled AndAlso tmp_feat.Selected Then
                            If list_of_id Is Nothing Then list_of_id = New List(Of String)
                            list_of_id.Add(tmp_feat.sellaTiaID)
                        End If
                        tmp_feat = Nothing
                    Next
                    If list_of_id IsNot Nothing AndAlso list_of_id.Count > 0 Then
                        ' As in the sewer writer, a section whose table is not first gets a
                        ' leading blank line even when no earlier section was written.
                        If t_index > 0 Then sw.WriteLine("")
                        sw.WriteLine("ms_LALoadAlloc")
                        For l_index As Integer = 0 To list_of_id.Count - 1
                            sw.WriteLine(list_of_id(l_index))
                        Next
                    End If
                Else
                    list_of_id = sellaTiaObvebexMain.sellaTiaService.Table(table_name(t_index)).SelectObjectIDs("ENABLED=True and SELECTED=True")
                    If list_of_id IsNot Nothing AndAlso list_of_id.Count > 0 Then
                        ' writeOK is reset for each table, because a Case Else for an earlier
                        ' table would otherwise leave it False.
                        writeOK = True
                        Select Case table_name(t_index)
                            Case "k_uzel"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Node")
                            Case "k_usek"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Link")
                            Case "k_cerpadlo"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Pump")
                            Case "k_preliv"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Weir")
                            Case "k_otvor"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("msm_Orifice")
                            Case "povodi"
                                If t_index > 0 Then sw.WriteLine("")
                                sw.WriteLine("ms_Catchment")
                            ' A table outside this list writes neither a header nor IDs, so its
                            ' selection is dropped from the file.
                            Case Else
                                writeOK = False
                        End Select
                        If writeOK Then
                            For l_index As Integer = 0 To list_of_id.Count - 1
                                sw.WriteLine(list_of_id(l_index))
                            Next
                        End If
                    End If
                End If
            Next
            sw.Flush()
            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection_MUS", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a single section with table_name itself as the header line, not mapped to an msm_
    ''' name, followed by each ID. An empty list gives a file holding only the header. There is no
    ''' Try, so errors reach the caller.
    ''' </summary>
    Private Sub SaveSelection_MUS(ByVal strFileName As String, ByVal table_name As String, ByVal list_of_id As List(Of String))
        Dim sw As IO.StreamWriter = New IO.StreamWriter(strFileName, False, System.Text.Encoding.Default)
        sw.WriteLine(table_name)
        For l_index As Integer = 0 To list_of_id.Count - 1
            sw.WriteLine(list_of_id(l_index))
        Next
        sw.Flush()
        sw.Close()
        sw.Dispose()
    End Sub

    ''' <summary>
    ''' Adds one element per table in array order, holding that table's enabled and selected IDs.
    ''' Tables with none are omitted, and a selection that is empty everywhere still saves a file
    ''' holding only the root.
    ''' </summary>
    Private Sub SaveSelection_XML(ByVal strFileName As String, ByVal table_name() As String)
        Try
            Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
            Dim xmlProcesingInstruction = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            xmlProcesingInstruction.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlProcesingInstruction)
            Dim xmlRoot = xmlDoc.CreateElement("sellaTiaSelection")
            xmlDoc.AppendChild(xmlRoot)
            Dim xmlNode As Xml.XmlElement = Nothing
            Dim list_of_id As List(Of String) = Nothing
            For table_index As Integer = 0 To table_name.Length - 1
                list_of_id = sellaTiaObvebexMain.sellaTiaService.Table(table_name(table_index)).SelectObjectIDs("ENABLED=True and SELECTED=True")
                If list_of_id IsNot Nothing AndAlso list_of_id.Count > 0 Then
                    xmlNode = CreateSelectionListElement(xmlDoc, table_name(table_index), list_of_id)
                    xmlRoot.AppendChild(xmlNode)
                End If
            Next
            xmlDoc.Save(strFileName)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection_XML", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same root and declaration as the array overload but always adds exactly one table
    ''' element, even for an empty list. Errors reach the caller because there is no Try.
    ''' </summary>
    Private Sub SaveSelection_XML(ByVal strFileName As String, ByVal table_name As String, ByVal list_of_id As List(Of String))
        Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
        Dim xmlProcesingInstruction = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
        xmlProcesingInstruction.Encoding = System.Text.Encoding.Default.HeaderName
        xmlDoc.AppendChild(xmlProcesingInstruction)
        Dim xmlRoot = xmlDoc.CreateElement("sellaTiaSelection")
        xmlDoc.AppendChild(xmlRoot)
        Dim xmlNode = CreateSelectionListElement(xmlDoc, table_name, list_of_id)
        xmlRoot.AppendChild(xmlNode)
        xmlDoc.Save(strFileName)
    End Sub

    ''' <summary>
    ''' Returns an element named after the table with one item child per ID, in list order, each
    ''' carrying the ID in its unedid attribute. The table element is created outside the Try, so a
    ''' table name that is not a valid XML name throws to the caller. An error while adding items is
    ''' logged, and the partly filled element is still returned.
    ''' </summary>
    Private Function CreateSelectionListElement(xmlDoc As Xml.XmlDocument, table_name As String, list_sellatia_id As List(Of String)) As Xml.XmlElement
        Dim xmlNode = xmlDoc.CreateElement(table_name)
        Try
            Dim xmlListNode As Xml.XmlElement = Nothing
            For item_index As Integer = 0 To list_sellatia_id.Count - 1
                xmlListNode = xmlDoc.CreateElement("item")
                xmlListNode.SetAttribute("unedid", list_sellatia_id(item_index))
                xmlNode.AppendChild(xmlListNode)
            Next
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaDataXML:CreateSelectionListElement", ex, "")
        End Try
        Return xmlNode
    End Function
End Class
