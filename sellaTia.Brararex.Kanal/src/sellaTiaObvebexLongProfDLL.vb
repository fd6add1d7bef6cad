' Shows a chain of sewer links as a longitudinal profile and keeps it in step with the network
' features. OpenLongProf copies the links into m_ListOfUsek and loads them into sellaTiaLP through
' RunDataTransferProcedure. RefreshData and a change of format run the same procedure again in
' update mode. The format combo and m_ListOfLPFormatFileNames are filled together, so a combo
' index also picks its file path. sellaTiaLP exists only after FillComboItems has run, so the
' constructor must call it before it subscribes to the profile's events. The DXF, table,
' stationing and selection actions do nothing until links have been opened.
Imports sellaTia.Common
Imports sellaTia.LongProfile
Imports sellaTia.TypeLib
Imports SpreadsheetGear.Windows.Forms

Imports System
Imports System.IO
Imports System.Xml

''' <summary>
''' Hosts a sellaTiaLongProfile drawn on picPic. The form passes mouse, key and paint events to it.
''' The profile's events come back as status text, highlighting, property dialogs and attribute
''' writes on the network features.
''' </summary>
Friend Class sellaTiaObvebexLongProfDLL
    Inherits Form

    ''' <summary>
    ''' Created in FillComboItems, either from the first valid format file or with the default
    ''' constructor, and after that only reformatted, never replaced.
    ''' </summary>
    Private sellaTiaLP As sellaTiaLongProfile       'promenna pro zpracovani uzluv a useku s grafikou

    ''' <summary>
    ''' Private copy of the links last passed to OpenLongProf. It is Nothing until then, and the
    ''' export, table, stationing and selection actions check for that.
    ''' </summary>
    Private m_ListOfUsek As List(Of IFeature)
    ''' <summary>
    ''' File paths kept parallel to toolFormat.Items: entry i is the file behind combo item i. It
    ''' stays Nothing when no valid format file was found.
    ''' </summary>
    Private m_ListOfLPFormatFileNames As List(Of String)
    ''' <summary>
    ''' True while RunDataTransferProcedure loads data into the profile. The two property-changed
    ''' handlers exit early while it is set, so property-change events raised during loading are not
    ''' written back to the features.
    ''' </summary>
    Private is_moving_data_into_long_profile As Boolean

    Public Sub New()
        Me.InitializeComponent()
        ' FillComboItems must run before the handlers are attached. It sets
        ' toolFormat.SelectedIndex to 0, and that change creates sellaTiaLP from the first format
        ' file, or it creates a default sellaTiaLongProfile when no format is found.
        m_ListOfUsek = Nothing

        '-- fill combos
        FillComboItems() 'vyplni combo

        '-- zduvodu toho, ze sellaTiaLongProfile je ve vlastni DLL, tak vyuziva udalosti k informovani programu
        AddHandler sellaTiaLP.OnEvent_ShowStatusInfo, AddressOf SellaTiaLP_OnEvent_ShowStatusInfo
        ' Each handler below runs on the profile's events. Most of them only look up features and
        ' show or highlight them; the two property-changed handlers write values back into the
        ' features.
        AddHandler sellaTiaLP.OnEvent_ShowPaperPositionInfo, AddressOf SellaTiaLP_OnEvent_ShowPaperPositionInfo
        AddHandler sellaTiaLP.OnEvent_ShowStationingInfo, AddressOf SellaTiaLP_OnEvent_ShowStationingInfo
        AddHandler sellaTiaLP.OnEvent_ShowElevationInfo, AddressOf SellaTiaLP_OnEvent_ShowElevationInfo
        AddHandler sellaTiaLP.OnEvent_EditNode, AddressOf SellaTiaLP_OnEvent_EditNode
        AddHandler sellaTiaLP.OnEvent_EditCrossing, AddressOf SellaTiaLP_OnEvent_EditCrossing
        AddHandler sellaTiaLP.OnEvent_EditConnectedObject, AddressOf SellaTiaLP_OnEvent_EditConnectedObject
        AddHandler sellaTiaLP.OnEvent_EditLink, AddressOf SellaTiaLP_OnEvent_EditLink
        AddHandler sellaTiaLP.OnEvent_ContextMenu, AddressOf SellaTiaLP_OnEvent_ContextMenu
        ' These two handlers are the only ones that modify feature attributes, and they rely on
        ' is_moving_data_into_long_profile to stay idle during loading.
        AddHandler sellaTiaLP.OnEvent_NodePropertyChanged, AddressOf SellaTiaLP_OnEvent_NodePropertyChanged
        AddHandler sellaTiaLP.OnEvent_LinkPropertyChanged, AddressOf SellaTiaLP_OnEvent_LinkPropertyChanged

    End Sub

    Private Sub sellaTiaObvebexLongProf_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Keeps the caption set by the caller before Load, so the language update does not
        ' overwrite it. RunDataTransferProcedure later builds the profile title from this caption.
        Dim str As String = Me.Text
        UpdateLanguageOfForm(Me)
        Me.Text = str
    End Sub

    Private Sub sellaTiaObvebexLongProf_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        ' Runs the resize logic once at first display so the picture and the profile's drawing
        ' area match the final form size.
        sellaTiaObvebexLongProf_Resize(sender, e)
    End Sub

    ''' <summary>
    ''' Resize can run before sellaTiaLP exists, hence the Nothing check below. The picture fills
    ''' the full width between the tool strip and the status strip.
    ''' </summary>
    Private Sub sellaTiaObvebexLongProf_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        Try
            Me.picPic.Left = 0
            Me.picPic.Width = Me.Width

            Me.picPic.Top = (Me.tStrip.Top + Me.tStrip.Height)
            Me.picPic.Height = (Me.sStrip.Top - Me.picPic.Top)

            ' The status panel gets the width left after the three info panels and a 20 pixel
            ' margin. For example, a strip of 800 with panels of 150, 120 and 120 gives 800 - 150
            ' - 120 - 120 - 20 = 390.
            Me.status.Width = Me.sStrip.Width - Me.paper_position.Width - Me.stationing.Width - Me.elevation.Width - 20

            If Not sellaTiaLP Is Nothing Then
                ' The profile is told the client size before the refresh, so the next paint draws
                ' at the new size.
                sellaTiaLP.SetDrawingArea(Me.picPic.ClientRectangle.Width, Me.picPic.ClientRectangle.Height)
                Me.picPic.Refresh()
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongProfDLL:sellaTiaObvebexLongProf_Resize", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexLongProf_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Passes picPic rather than the form as the sender, so the profile handles keys in terms
        ' of its drawing control, the same sender the mouse handlers use.
        Me.sellaTiaLP.Event_KeyDown(Me.picPic, e)
    End Sub

    Private Sub picPic_MouseDown(sender As Object, e As MouseEventArgs) Handles picPic.MouseDown
        ' Mouse input is forwarded unchanged. Hits on objects come back through the OnEvent_Edit
        ' handlers below.
        Me.sellaTiaLP.Event_MouseDown(sender, e)
    End Sub
    Private Sub picPic_MouseHover(sender As Object, e As EventArgs) Handles picPic.MouseHover
        Me.sellaTiaLP.Event_MouseHover(sender, e)
    End Sub
    Private Sub picPic_MouseMove(sender As Object, e As MouseEventArgs) Handles picPic.MouseMove
        Me.sellaTiaLP.Event_MouseMove(sender, e)
    End Sub
    Private Sub picPic_MouseUp(sender As Object, e As MouseEventArgs) Handles picPic.MouseUp
        Me.sellaTiaLP.Event_MouseUp(sender, e)
    End Sub
    Private Sub picPic_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseWheel
        Me.sellaTiaLP.Event_MouseWheel(sender, e)
    End Sub
    Private Sub picPic_Paint(sender As Object, e As PaintEventArgs) Handles picPic.Paint
        ' All drawing on picPic is done by the profile on each paint; the form draws nothing
        ' itself.
        Me.sellaTiaLP.Event_Paint(sender, e)
    End Sub

    Private Sub toolStationing_Click(sender As Object, e As EventArgs) Handles toolStationing.Click
        ComputeAndSetStationing()
    End Sub

    Private Sub toolTerrainBreaks_Click(sender As Object, e As EventArgs) Handles toolTerrainBreaks.Click
        AddTerrainBreakes()
    End Sub

    Private Sub toolSelection_Click(sender As Object, e As EventArgs) Handles toolSelection.Click
        SelectDataOfLongProfile()
    End Sub

    Private Sub toolDXF_Click(sender As Object, e As EventArgs) Handles toolDXF.Click
        If Not m_ListOfUsek Is Nothing AndAlso m_ListOfUsek.Count > 0 Then
            ' An empty path returned from the dialog means nothing is written.
            Dim str_dxf_file As String = sellaTiaObvebexMain.ShowSaveFileDialogue(3, Me.Text, True)
            If str_dxf_file.Length > 0 Then
                If My.Computer.FileSystem.FileExists(str_dxf_file) Then
                    ' Any existing file at the chosen path is deleted before DXFToFile writes, so
                    ' the export always starts from a missing file.
                    My.Computer.FileSystem.DeleteFile(str_dxf_file)
                End If

                sellaTiaLP.DXFToFile(str_dxf_file)
                MessageBox.Show(Me.toolDXF.Text & ":" & vbNewLine & str_dxf_file, Me.toolDXF.ToolTipText, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub toolToTable_Click(sender As Object, e As EventArgs) Handles toolToTable.Click
        If Not m_ListOfUsek Is Nothing AndAlso m_ListOfUsek.Count > 0 Then
            ' The sheet form may be Nothing, in which case nothing is filled.
            Dim frmSheet As unEdSheet = CommonData.ShowFreeDockedSheetForm()
            If Not frmSheet Is Nothing Then
                frmSheet.Cursor = Cursors.WaitCursor
                frmSheet.Text = UpdateLanguageOfTextItem("report_stationing_water_level")
                ' DirectCast needs a control named dataGrid of type WorkbookView on the sheet
                ' form. The wait cursor stays on while the stationing and water level rows are
                ' written for every link in m_ListOfUsek.
                Dim grid As WorkbookView = DirectCast(frmSheet.Controls.Item("dataGrid"), WorkbookView)

                FillGridBySelectionList_StationingAndWaterLevel(grid, m_ListOfUsek)
                frmSheet.Cursor = Cursors.Default
            End If
        End If
    End Sub

    Private Sub toolToMemory_Click(sender As Object, e As EventArgs) Handles toolToMemory.Click
        sellaTiaLP.BitmapToClipboard()
    End Sub

    Private Sub toolTools_Click(sender As Object, e As EventArgs) Handles toolTools.Click
        ' The dialog comes from the profile, and it is shown modeless with this form as owner only
        ' when it is not already visible, so repeated clicks do not show it twice.
        Dim frmTools As sellaTiaLPTools = sellaTiaLP.GetToolsDialogue(False)
        If Not frmTools.Visible Then
            frmTools.Show(Me)
        End If
    End Sub

    Private Sub toolSettings_Click(sender As Object, e As EventArgs) Handles toolSettings.Click
        Dim frmSettings As sellaTiaLPData = sellaTiaLP.GetSettingsDialogue(False)
        If Not frmSettings.Visible Then
            frmSettings.Show(Me)
        End If
    End Sub

    Private Sub toolDataCheckSettings_Click(sender As System.Object, e As System.EventArgs) Handles toolDataCheckSettings.Click
        sellaTiaLP.DataCheckSettings()
    End Sub

    Private Sub toolDataCheckRun_Click(sender As System.Object, e As System.EventArgs) Handles toolDataCheckRun.Click
        sellaTiaLP.DataCheckAndReport()
        ' Refresh repaints picPic so the results of the data check appear at once; the clear
        ' action below does the same.
        Me.picPic.Refresh()
    End Sub

    Private Sub toolDataCheckClear_Click(sender As System.Object, e As System.EventArgs) Handles toolDataCheckClear.Click
        sellaTiaLP.DataCheckClear()
        Me.picPic.Refresh()
    End Sub

    ''' <summary>
    ''' The first call, raised from FillComboItems, creates the profile. Later calls switch the
    ''' format of the existing profile and reload the links in update mode. SelectedIndex maps
    ''' straight into m_ListOfLPFormatFileNames because both were filled together.
    ''' </summary>
    Private Sub toolFormat_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles toolFormat.SelectedIndexChanged
        If sellaTiaLP Is Nothing Then
            If Not (m_ListOfLPFormatFileNames Is Nothing) AndAlso (m_ListOfLPFormatFileNames.Count > 0) AndAlso (toolFormat.SelectedIndex >= 0) Then
                sellaTiaLP = New sellaTiaLongProfile(m_ListOfLPFormatFileNames(toolFormat.SelectedIndex))
            End If
        Else
            If Not (m_ListOfLPFormatFileNames Is Nothing) AndAlso (m_ListOfLPFormatFileNames.Count > 0) AndAlso (toolFormat.SelectedIndex >= 0) Then
                sellaTiaLP.ChangeFormat(m_ListOfLPFormatFileNames(toolFormat.SelectedIndex))
                ' RefreshData does nothing until links have been opened, so changing the format
                ' before OpenLongProf only switches the format.
                RefreshData()
            End If
        End If
    End Sub

    Private Sub SellaTiaLP_OnEvent_ShowStatusInfo(info_text As String)
        Me.status.Text = info_text
    End Sub
    Private Sub SellaTiaLP_OnEvent_ShowPaperPositionInfo(info_text As String)
        Me.paper_position.Text = info_text
    End Sub
    Private Sub SellaTiaLP_OnEvent_ShowStationingInfo(info_text As String)
        Me.stationing.Text = info_text
    End Sub
    Private Sub SellaTiaLP_OnEvent_ShowElevationInfo(info_text As String)
        Me.elevation.Text = info_text
    End Sub

    ''' <summary>
    ''' An empty table name falls back to the node table k_uzel. An id not found in the table does
    ''' nothing.
    ''' </summary>
    Private Sub SellaTiaLP_OnEvent_EditNode(ByVal object_id As String, Optional ByVal object_table As String = "")
        If object_table.Length < 1 Then
            object_table = "k_uzel"
        End If
        Dim dataNode As IFeature = sellaTiaService.Table(object_table).Feature(object_id)
        If Not dataNode Is Nothing Then
            sellaTiaService.HighlightFeature(object_table, dataNode.Index, True)
            If object_table = "k_uzel" Then
                ' The plug-in node dialog opens when the Shift state equals
                ' MouseUpShiftKeyShowProperties. Otherwise the generic property view opens. For
                ' example, with the setting True, a click with Shift held opens the plug-in dialog
                ' and a click without Shift opens the property view.
                If sellaTiaService.MouseUpShiftKeyShowProperties = My.Computer.Keyboard.ShiftKeyDown Then
                    'ShiftKey reverse value
                    ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Nodes", dataNode.Index)
                Else
                    sellaTiaService.ShowFeatureProperties(object_table, dataNode.Index)
                End If
            Else
                'neni to uzel
                sellaTiaService.ShowFeatureProperties(object_table, dataNode.Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matching uses only sellatia_id in ListOfCrossingPoints, object_table is not used, and the
    ''' first match wins.
    ''' </summary>
    Private Sub SellaTiaLP_OnEvent_EditCrossing(ByVal object_id As String, Optional ByVal object_table As String = "")

        If Not (ListOfCrossingPoints Is Nothing) AndAlso (ListOfCrossingPoints.Count > 0) Then
            For Each cp In ListOfCrossingPoints
                If String.Equals(cp.sellatia_id, object_id) Then
                    ' The table stored with the crossing point, not the event's table, decides
                    ' where the feature is looked up and highlighted.
                    sellaTiaService.HighlightFeature(cp.table, sellaTiaService.Table(cp.table).Feature(cp.sellatia_id).Index, True)
                    sellaTiaService.ShowFeatureProperties(cp.table, sellaTiaService.Table(cp.table).Feature(cp.sellatia_id).Index)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For a node, the one pipe leading into it is opened instead of the node itself. The node is
    ''' highlighted, but no dialog opens for it.
    ''' </summary>
    Private Sub SellaTiaLP_OnEvent_EditConnectedObject(ByVal object_id As String, Optional ByVal object_table As String = "")
        'je nutne tento objekt vyhledat a pokud je to vstupni/vystupni uzel dane trasy propojeni tak editovat
        If object_table.Length < 1 Then
            object_table = "k_uzel"
        End If
        Dim dataNode As IFeature = sellaTiaService.Table(object_table).Feature(object_id)
        If Not dataNode Is Nothing Then
            sellaTiaService.HighlightFeature(object_table, dataNode.Index, False)
            Dim lstConnectedLinks As List(Of IFeature) = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(dataNode)
            ' Only a node with exactly one incoming link is followed; zero or several incoming
            ' links leave just the node highlighted. The link must also belong to k_usek.
            If Not lstConnectedLinks Is Nothing AndAlso lstConnectedLinks.Count = 1 Then
                If object_table = "k_uzel" Then
                    If String.Equals(lstConnectedLinks(0).Parent.Name, "k_usek") Then
                        sellaTiaService.HighlightFeature("k_usek", lstConnectedLinks(0).Index, True)
                        ' The same Shift rule as for nodes selects between the plug-in line dialog
                        ' and the generic property view.
                        If sellaTiaService.MouseUpShiftKeyShowProperties = My.Computer.Keyboard.ShiftKeyDown Then
                            'ShiftKey reverse value
                            sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Lines", lstConnectedLinks(0).Index)
                        Else
                            sellaTiaService.ShowFeatureProperties("k_usek", lstConnectedLinks(0).Index)
                        End If
                    End If
                Else
                    'neni to uzel
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The search covers only the features loaded into the profile, matching both id and table
    ''' name. An empty table name defaults to k_usek.
    ''' </summary>
    Private Sub SellaTiaLP_OnEvent_EditLink(ByVal object_id As String, Optional ByVal object_table As String = "")

        If object_table.Length < 1 Then
            object_table = "k_usek"
        End If

        For Each dataLine As IFeature In m_ListOfUsek
            If dataLine.sellaTiaID.Equals(object_id) AndAlso dataLine.Parent.Name.Equals(object_table) Then
                sellaTiaService.HighlightFeature(dataLine.Parent.Name, dataLine.Index, True)
                If String.Equals(dataLine.Parent.Name, "k_usek") Then
                    ' Here the plug-in line dialog opens when the Shift state differs from
                    ' MouseUpShiftKeyShowProperties, and the generic property view opens when they
                    ' match.
                    If sellaTiaService.MouseUpShiftKeyShowProperties <> My.Computer.Keyboard.ShiftKeyDown Then
                        'ShiftKey reverse value
                        sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Lines", dataLine.Index)
                    Else
                        sellaTiaService.ShowFeatureProperties("k_usek", dataLine.Index)
                    End If
                ElseIf String.Equals(dataLine.Parent.Name, "k_cerpadlo") Then
                    ' Pumps and weirs always open their plug-in dialogs, whatever the Shift state.
                    ' Orifices in k_otvor are only highlighted.
                    sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Pumps", dataLine.Index)
                ElseIf String.Equals(dataLine.Parent.Name, "k_preliv") Then
                    sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_KANAL_Weirs", dataLine.Index)
                ElseIf String.Equals(dataLine.Parent.Name, "k_otvor") Then
                    'nic
                Else
                    ' A link from any other table is highlighted but opens nothing, and the
                    ' handler ends.
                    Exit Sub 'neznamy typ objektu
                End If
                Exit For
            End If
        Next

    End Sub

    Private Sub SellaTiaLP_OnEvent_ContextMenu(ByVal location As System.Drawing.Point, ByVal object_id As String, Optional ByVal object_table As String = "")
    End Sub

    Private Sub SellaTiaLP_OnEvent_NodePropertyChanged(ByVal object_id As String, ByVal property_name As String, ByVal property_value As Object, Optional ByVal object_table As String = "")

        If is_moving_data_into_long_profile Then Exit Sub

        If object_table.Length < 1 Then
            object_table = "k_uzel"
        End If
        Dim dataNode As IFeature = sellaTiaService.Table(object_table).Feature(object_id)
        If Not dataNode Is Nothing Then
            ' The current terrain level is read before the property switch because both cases
            ' derive the invert level from it.
            Dim terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(dataNode)
            Select Case property_name
                Case "z"
                    Dim invert_level As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(dataNode)
                    ' For z, the node's depth is kept while the terrain moves. Example: terrain
                    ' 250.0 and invert 247.5 give depth 2.5. A new z of 251.0 then sets terrain
                    ' 251.0 and invert 248.5.
                    Dim depth As Double = terrain_level - invert_level
                    ' If the value does not parse, neither level is written.
                    If Double.TryParse(property_value.ToString, terrain_level) Then
                        sellaTiaObvebexAttributes.SetNodeTerrainLevel(dataNode, terrain_level)
                        sellaTiaObvebexAttributes.SetNodeInvertLevel(dataNode, terrain_level - depth)
                    End If
                Case "depth"
                    Dim depth As Double = 0.0
                    If Double.TryParse(property_value.ToString, depth) Then
                        ' For depth, the terrain stays and only the invert moves. Example: terrain
                        ' 250.0 with depth 3.0 gives invert 247.0.
                        sellaTiaObvebexAttributes.SetNodeInvertLevel(dataNode, terrain_level - depth) 'hloubka na vstupu
                    End If
            End Select

            ' The property grid is refreshed whenever the node was found, even when the property
            ' name matched no case.
            sellaTiaService.UpdatePropertyGrid()
        End If
    End Sub

    Private Sub SellaTiaLP_OnEvent_LinkPropertyChanged(ByVal object_id As String, ByVal property_name As String, ByVal property_value As Object, Optional ByVal object_table As String = "")

        If is_moving_data_into_long_profile Then Exit Sub

        If object_table.Length < 1 Then
            object_table = "k_usek"
        End If

        ' Only links of the loaded profile are searched. Pumps, weirs and orifices are recognised
        ' but none of their properties are written.
        For Each dataLine As IFeature In m_ListOfUsek
            If dataLine.sellaTiaID.Equals(object_id) AndAlso dataLine.Parent.Name.Equals(object_table) Then
                If String.Equals(dataLine.Parent.Name, "k_usek") Then
                    Select Case property_name
                        Case "start_depth" 'start_stationing|start_elevation|start_x|start_y
                            ' The parsed value is treated as a depth below the terrain of the
                            ' link's upstream node. Example: terrain 250.0 and value 2.5 set the
                            ' upstream level to 247.5. The end_depth case does the same with the
                            ' downstream node.
                            Dim upstream_terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(dataLine))
                            Dim upstream_invert_level As Double = 0.0
                            If Double.TryParse(property_value.ToString, upstream_invert_level) Then
                                sellaTiaObvebexAttributes.SetPipeUpstreamLevel(dataLine, upstream_terrain_level - upstream_invert_level)
                            End If
                        Case "end_depth" 'end_stationing|end_elevation|end_x|end_y
                            Dim downstream_terrain_level = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(dataLine))
                            Dim downstream_invert_level As Double = 0.0
                            If Double.TryParse(property_value.ToString, downstream_invert_level) Then
                                sellaTiaObvebexAttributes.SetPipeDownstreamLevel(dataLine, downstream_terrain_level - downstream_invert_level)
                            End If
                    End Select

                ElseIf String.Equals(dataLine.Parent.Name, "k_cerpadlo") Then
                ElseIf String.Equals(dataLine.Parent.Name, "k_preliv") Then
                ElseIf String.Equals(dataLine.Parent.Name, "k_otvor") Then
                Else
                    ' Any other table ends the search. The property grid below is still refreshed,
                    ' as it is when no link matched.
                    Exit For 'neznamy typ objektu
                End If

                Exit For
            End If
        Next

        sellaTiaService.UpdatePropertyGrid()

    End Sub

    ''' <summary>
    ''' Update mode keeps the profile's existing nodes and links and reloads the same m_ListOfUsek
    ''' into them, for example after a format change.
    ''' </summary>
    Public Sub RefreshData()
        If Not m_ListOfUsek Is Nothing AndAlso m_ListOfUsek.Count > 0 Then
            RunDataTransferProcedure(True)
        End If
    End Sub

    Public Sub OpenLongProf(ListOfUsek As List(Of IFeature))
        If Not ListOfUsek Is Nothing AndAlso ListOfUsek.Count > 0 Then
            ' ToList copies the list, so later changes to the caller's list do not affect this
            ' form, though the features themselves are shared. A Nothing or empty argument leaves
            ' the current profile unchanged.
            m_ListOfUsek = ListOfUsek.ToList()
            RunDataTransferProcedure(False)
        End If
    End Sub

    Private Sub RunDataTransferProcedure(is_it_update As Boolean)

        ' Set before the transfer and cleared after it, so any property-changed events raised
        ' while data moves in are ignored by the handlers above.
        is_moving_data_into_long_profile = True

        If Not is_it_update Then
            ' Only a fresh open clears the profile; an update keeps its existing data.
            sellaTiaLP.ClearNodesAndLinksData()
        End If

        LongSectDataTransferProcedure(sellaTiaLP, m_ListOfUsek, is_it_update, 0.0F)

        is_moving_data_into_long_profile = False

        sellaTiaLP.RedrawCanvas(picPic.ClientRectangle)
        ' The caption is built from LongProfTitle with the form text as its argument, which is why
        ' Load keeps that text.
        sellaTiaLP.SetLongitudinalSectionCaption(String.Format(LongProfTitle, Me.Text))

        ' Sends a synthetic Enter key through the same path as a real key press, before the final
        ' repaint.
        Me.sellaTiaObvebexLongProf_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.Enter))
        Me.picPic.Refresh()

    End Sub

    Private Sub ComputeAndSetStationing()

        If Not m_ListOfUsek Is Nothing AndAlso m_ListOfUsek.Count > 0 Then

            Dim lstNodeNames As New List(Of String)
            ' Node names come from the profile in its own order, and each node's Stationing
            ' attribute there is the value saved back.
            sellaTiaLP.FillListOfNodeNamesInLongitudinalSection(lstNodeNames)

            If lstNodeNames.Count > 0 Then
                Dim str_stationing As Object = Nothing
                Dim dbl_stationing As Single = 0
                Dim dataNode As IFeature = Nothing
                For i As Integer = 0 To lstNodeNames.Count - 1 Step 1
                    str_stationing = sellaTiaLP.GetNodeAttribute(lstNodeNames(i), "Stationing")
                    If Not (str_stationing Is Nothing) Then
                        ' Only names whose Stationing attribute is not Nothing are saved; the
                        ' value is stored as a Single.
                        dbl_stationing = Convert.ToSingle(str_stationing)
                        ' Lookup order: first the nodes attached to the loaded links, then the
                        ' table of the first link's start connection, then the table of its end
                        ' connection. A name found in none of them is skipped.
                        dataNode = unEdObvebexFindSelect.GetNodeFromListOfLinksByName(m_ListOfUsek, lstNodeNames(i))
                        If Not dataNode Is Nothing Then
                            sellaTiaObvebexAttributes.SetNodeStationing(dataNode, dbl_stationing)
                        Else
                            ' The table name is checked in Tables before Table() is called, so
                            ' only existing tables are searched.
                            If sellaTiaService.Tables.ContainsKey(m_ListOfUsek(0).FromConnection.FeatureTable) Then
                                dataNode = sellaTiaService.Table(m_ListOfUsek(0).FromConnection.FeatureTable).Feature(lstNodeNames(i))
                            End If
                            If Not dataNode Is Nothing Then
                                sellaTiaObvebexAttributes.SetNodeStationing(dataNode, dbl_stationing)
                            Else
                                If sellaTiaService.Tables.ContainsKey(m_ListOfUsek(0).ToConnection.FeatureTable) Then
                                    dataNode = sellaTiaService.Table(m_ListOfUsek(0).ToConnection.FeatureTable).Feature(lstNodeNames(i))
                                    If Not dataNode Is Nothing Then
                                        sellaTiaObvebexAttributes.SetNodeStationing(dataNode, dbl_stationing)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' The confirmation is shown whenever links are loaded, even if no node name was
            ' returned or none was found.
            MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_stationing_saved"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_saving_stationing"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub AddTerrainBreakes()

        ' The canvas is redrawn and picPic refreshed only when FindAndInsertTerrainBreakes reports
        ' True.
        If FindAndInsertTerrainBreakes(sellaTiaLP, m_ListOfUsek) Then

            sellaTiaLP.RedrawCanvas(picPic.ClientRectangle)
            picPic.Refresh()

        End If

    End Sub

    Private Sub SelectDataOfLongProfile()

        ' Needs at least two links; with a single link nothing is selected.
        If Not m_ListOfUsek Is Nothing AndAlso m_ListOfUsek.Count > 1 Then
            Dim dataNode As IFeature = Nothing
            For i As Integer = 0 To m_ListOfUsek.Count - 1 Step 1
                m_ListOfUsek(i).Selected = True

                ' Both end nodes of each link are selected, so a node shared by two neighbouring
                ' links is set twice with the same result.
                dataNode = sellaTiaObvebexAttributes.GetPipeUpstreamNode(m_ListOfUsek(i))
                If Not dataNode Is Nothing Then
                    dataNode.Selected = True
                End If

                dataNode = sellaTiaObvebexAttributes.GetPipeDownstreamNode(m_ListOfUsek(i))
                If Not dataNode Is Nothing Then
                    dataNode.Selected = True
                End If
            Next
            ' One redraw after the loop shows the whole selection at once.
            sellaTiaService.Redraw()
        End If

    End Sub

    ''' <summary>
    ''' Builds the format list from the default file in the application data folder, followed by
    ''' every file directly in the LongProf folder under My Documents. A file is listed only if it
    ''' exists, loads as XML, and has a sellaTiaLongProfile root of type sewer_gravity or
    ''' sewer_delivery, case ignored. It also needs a format child, whose name is shown.
    ''' </summary>
    Private Sub FillComboItems()

        Dim lst_lp_format_file_names As New List(Of String)

        ' The default format file comes first, so when it is valid it becomes combo index 0 and
        ' the initial format.
        lst_lp_format_file_names.Add(Path.Combine(sellaTiaService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaLongProfileKanal.xml")) 'inicializace

        '-- zjistim jestli existuje adresar pro uživatelske formáty podélného profilu
        Dim str_lp_format_dir As String = Path.Combine(sellaTiaService.GetDirectoryName_SpecialFolderMyDocuments(), "LongProf")
        If My.Computer.FileSystem.DirectoryExists(str_lp_format_dir) Then
            ' Only files directly in the folder are listed, not those in subfolders, and every
            ' file is tried whatever its extension.
            Dim array_of_file_names As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(str_lp_format_dir)
            If Not array_of_file_names Is Nothing AndAlso array_of_file_names.Count > 0 Then
                For Each str_file_name As String In array_of_file_names
                    lst_lp_format_file_names.Add(str_file_name)
                Next
            End If
        End If

        ' Both the path list and the combo items are reset together, keeping their indices
        ' aligned.
        m_ListOfLPFormatFileNames = Nothing
        Me.toolFormat.Items.Clear()

        For Each str_file_name As String In lst_lp_format_file_names
            If File.Exists(str_file_name) Then
                Dim xml_doc As XmlDocument = New XmlDocument
                ' With no resolver, references to external resources such as DTDs are not fetched
                ' while loading.
                xml_doc.XmlResolver = Nothing
                Try
                    xml_doc.Load(str_file_name)
                Catch ex As XmlException
                    ' A file that is not well-formed XML is skipped, and the remaining files are
                    ' still checked.
                    Continue For
                End Try

                Dim docroot As XmlNode = xml_doc.DocumentElement
                If Not (docroot Is Nothing) AndAlso (docroot.Name.Equals("sellaTiaLongProfile")) Then

                    Dim str_long_prof_format_type As String = GetElementAttributeValue(docroot, "type")
                    ' The type is lowercased before comparison, so SEWER_GRAVITY is accepted as
                    ' well as sewer_gravity.
                    If str_long_prof_format_type.ToLower.Equals("sewer_gravity") OrElse str_long_prof_format_type.ToLower.Equals("sewer_delivery") Then
                        Dim node As XmlNode = docroot.SelectSingleNode("format")
                        If Not node Is Nothing Then

                            Dim str_format_name As String = GetElementAttributeValue(node, "name")
                            If (m_ListOfLPFormatFileNames Is Nothing) Then
                                m_ListOfLPFormatFileNames = New List(Of String)
                            End If
                            ' The path and the shown name are added in the same step; this keeps
                            ' entry i of both lists for the same file.
                            m_ListOfLPFormatFileNames.Add(str_file_name)
                            Me.toolFormat.Items.Add(str_format_name)
                        End If
                    End If

                End If 'docroot...

            End If 'if exists
        Next

        ' Setting index 0 raises SelectedIndexChanged, which creates sellaTiaLP. With no format at
        ' all the default constructor is used and m_ListOfLPFormatFileNames stays Nothing.
        If Me.toolFormat.Items.Count > 0 Then
            Me.toolFormat.SelectedIndex = 0
        Else
            Me.sellaTiaLP = New sellaTiaLongProfile
        End If

    End Sub

End Class
