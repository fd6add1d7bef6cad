''' <summary>
''' Adds an export submenu to the host's File menu, plus a synchronization entry under Tools for
''' some configurations, and runs the chosen export when an item is clicked. The constructor builds
''' the menus after creating the shared service held in unEdExportMain. Every added item routes to
''' MenuItem_Click, which picks an action by the item's Name, checks a licence and calls one export
''' method. Each export gets a target from a dialog, selects a writer by file extension and brackets
''' the write with progress calls and usually GlobalStopRedrawing. RunFunction offers a menu-free
''' route into ExportToEpanetFile.
''' </summary>
Public Class unEdExport
	Implements TypeLib.IPlugin

    ''' <summary>
    ''' Shown as the plugin's Name and as the submenu caption. The constructor replaces this default
    ''' with localized text, so it stays as written only when the service already existed or could
    ''' not be created.
    ''' </summary>
    Private strPluginName As String = "DATA EXPORT"
    ''' <summary>
    ''' Key of the submenu in both the main menu strip and the File drop-down, and the prefix of
    ''' each child item's Name. MenuItem_Click matches the same concatenations, so changing it here
    ''' changes both sides together.
    ''' </summary>
    Private strBaseName As String = "PlugIn_EXPORT"

    ''' <summary>
    ''' Menus are added only when this constructor is the one that creates the shared service. If
    ''' unEdService already exists, or creation leaves it Nothing, the name keeps its default and no
    ''' menu item appears. Only the first MenuStrip found among the main form's top-level controls
    ''' is extended.
    ''' </summary>
    Public Sub New()
        If unEdExportMain.unEdService Is Nothing Then
            unEdExportMain.CreateInstanceOfUnEdService()
            If Not unEdExportMain.unEdService Is Nothing Then
                ' The localized text becomes both the plugin name and the submenu caption, so it
                ' is fetched before AddMenuItems builds the menu.
                strPluginName = unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.unEdMDIForm.PlugIn_EXPORT.Text")
                For Each ctrl As Control In unEdExportMain.unEdService.GetMainForm.Controls
                    If ctrl.GetType Is GetType(MenuStrip) Then
                        AddMenuItems(ctrl)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

	Public ReadOnly Property Name As String Implements TypeLib.IPlugin.Name
		Get
			Return strPluginName
		End Get
	End Property

    ''' <summary>
    ''' Returns only the file name, with no folder, of the assembly this code runs from, taken from
    ''' its Location.
    ''' </summary>
    Public ReadOnly Property AssemblyName() As String Implements TypeLib.IPlugin.AssemblyName
        Get
            Dim strLocation As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            Return My.Computer.FileSystem.GetFileInfo(strLocation).Name
        End Get
    End Property

    ''' <summary>
    ''' Entry point that the host calls by name. Names are matched case-sensitively, and an
    ''' unmatched name, a wrong parameter count or an empty value returns False. True means
    ''' ExportToEpanetFile was called, not that a file was written: that method catches its own
    ''' errors and writes only for an .inp extension.
    ''' </summary>
    Public Function RunFunction(function_name As String, ByVal ParamArray parameters() As Object) As Boolean Implements TypeLib.IPlugin.RunFunction
        Select Case function_name
            Case "EXPORT_EPANET_INP"
                ' Exactly one parameter, the target path. An empty path returns False instead of
                ' falling back to the save dialog that ExportToEpanetFile would otherwise show.
                If parameters.Count = 1 Then
                    Dim strFileName As String = parameters(0).ToString
                    If strFileName.Length > 0 Then
                        ExportToEpanetFile(strFileName)
                        Return True
                    End If
                End If
            Case "EXPORT_EPANET_RC_INP"
                ' Expects path, junction id and demand, in that order. The demand goes through
                ' Single.TryParse with the current culture, so "12.5" becomes 12.5 where the
                ' decimal separator is a dot. A value such as "abc" makes the call return False
                ' without exporting.
                If parameters.Count = 3 Then
                    Dim strFileName As String = parameters(0).ToString
                    Dim junction_add_demand_id As String = parameters(1).ToString
                    Dim dDemand As Single = 0.0
                    If strFileName.Length > 0 Then
                        If junction_add_demand_id.Length > 0 Then
                            If Single.TryParse(parameters(2).ToString, dDemand) Then
                                ExportToEpanetFile(strFileName, junction_add_demand_id, dDemand)
                                Return True
                            End If
                        End If
                    End If
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The mouse and redraw hooks below all return False without doing anything, so this plugin
    ''' takes part in no canvas input or drawing.
    ''' </summary>
    Public Function Event_MouseDown(sender As Object, e As MouseEventArgs, mode As TypeLib.enumWorkingMode, no_pixels_in_m As Double, coor As TypeLib.unEdPoint, list_of_tables As List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseDown
        Return False
	End Function

	Public Function Event_MouseMove(sender As Object, e As MouseEventArgs, mode As TypeLib.enumWorkingMode, no_pixels_in_m As Double, coor As TypeLib.unEdPoint, list_of_tables As List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseMove
		Return False
	End Function

	Public Function Event_MouseUp(sender As Object, e As MouseEventArgs, mode As TypeLib.enumWorkingMode, no_pixels_in_m As Double, coor As TypeLib.unEdPoint, list_of_tables As List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseUp
		Return False
	End Function

    Public Function RedrawBackground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean Implements TypeLib.IPlugin.RedrawBackground
        Return False
	End Function

	Public Function RedrawForeground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean Implements TypeLib.IPlugin.RedrawForeground
        Return False
	End Function

	''' <summary>
	''' Builds the export submenu and inserts it after a separator in the File menu. Any earlier
	''' item with the same key is removed first, both from the top level and from File, so a
	''' repeated call does not leave two copies. Any exception, including a missing mnuFile item, is
	''' logged through GlobalWriteError, and the menus stay as far as they got.
	''' </summary>
	Private Sub AddMenuItems(ms As MenuStrip)
		Try
			If ms.Items.ContainsKey(strBaseName) Then
				ms.Items.RemoveByKey(strBaseName)
			End If

			Dim tsFile As ToolStripMenuItem = ms.Items("mnuFile")
			If tsFile.DropDownItems.ContainsKey(strBaseName) Then
				tsFile.DropDownItems.RemoveByKey(strBaseName)
			End If

			Dim tm As New ToolStripMenuItem
			tm.Name = strBaseName
			tm.Text = strPluginName

			' Each item gets its Name straight after Add, by taking the last entry in the
			' collection. MenuItem_Click dispatches on these names, so the suffixes must match its
			' Case labels exactly.
			tm.DropDownItems.Add("Export do vektorového souboru", Nothing, AddressOf MenuItem_Click)
			tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportToVectorFile"

			Dim strApp As String = unEdExportMain.unEdService.GetApplicationName
			' The remaining items appear only when the application name contains this token,
			' ignoring case. Within that, each group appears only when GetPlugIn reports the
			' matching plugin DLL as loaded.
			If strApp.ToUpper.Contains("BRARAREX") Then
				If Not unEdExportMain.unEdService.GetPlugIn("sellaTia.Brararex.Kanal.dll") Is Nothing Then
					tm.DropDownItems.Add("Obecný formát Prefabrikovaných kanalizačních šachet", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportXMLPrecastSewerManholes"

					tm.DropDownItems.Add("Data SWMM", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportSWMM"

					tm.DropDownItems.Add("Data MOUSE", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportMOUSE"

					tm.DropDownItems.Add("Data MikeUrban", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportMikeUrban"

					tm.DropDownItems.Add("MikeUrban Simple XML", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportMikeUrbanSimpleXML"
				End If

				If Not unEdExportMain.unEdService.GetPlugIn("sellaTia.Brararex.Voda.dll") Is Nothing Then
					tm.DropDownItems.Add("Data EPANET", Nothing, AddressOf MenuItem_Click)
					tm.DropDownItems(tm.DropDownItems.Count - 1).Name = strBaseName + "_ExportEpanet"
				End If
			End If

			' The separator is created once, right after mnuFileSaveAs, and a separator left by an
			' earlier call is reused. If mnuFileSaveAs is missing, IndexOfKey gives -1 and the
			' separator goes to position 0.
			Dim index As Integer = -1
			If Not tsFile.DropDownItems.ContainsKey("mnuFileIESeparator") Then
				index = tsFile.DropDownItems.IndexOfKey("mnuFileSaveAs")
				Dim sepFile As New ToolStripSeparator
				sepFile.Name = "mnuFileIESeparator"
				tsFile.DropDownItems.Insert(index + 1, sepFile)
			End If

			' The submenu always goes immediately below the separator, ahead of whatever followed
			' it before.
			index = tsFile.DropDownItems.IndexOfKey("mnuFileIESeparator")
			tsFile.DropDownItems.Insert(index + 1, tm)

			If strApp.ToUpper.Contains("BRARAREX") Then
				If Not unEdExportMain.unEdService.GetPlugIn("sellaTia.Brararex.Kanal.dll") Is Nothing Then
					'OBVEBEX4 <=> Mike Urban
					Dim strTTM As String = "PlugIn_EXPORT_IMPORT_OBVEBEX_MU"
					' The Tools entry is shared by key. If an item with this name already exists,
					' its drop-down gets the new child. Otherwise a new parent is made and
					' inserted just before mnuToolsSeparator, which therefore has to be present.
					Dim tmTools As ToolStripMenuItem = ms.Items("mnuTools")
					Dim mn As ToolStripMenuItem
					If tmTools.DropDownItems.ContainsKey(strTTM) Then
						mn = tmTools.DropDownItems(strTTM)
					Else
						mn = New ToolStripMenuItem
						mn.Name = strTTM
						mn.Text = "MikeUrban synchronization"
					End If
					mn.DropDownItems.Add("OBVEBEX4 => MU", Nothing, AddressOf MenuItem_Click)
					mn.DropDownItems(mn.DropDownItems.Count - 1).Name = strTTM + "_FromObvebexToMU"

					If Not tmTools.DropDownItems.ContainsKey(strTTM) Then
						index = tmTools.DropDownItems.IndexOfKey("mnuToolsSeparator")
						tmTools.DropDownItems.Insert(index, mn)
					End If
				End If
			End If
		Catch ex As Exception
			unEdExportMain.GlobalWriteError("unEdExport:AddMenuItems", ex, "")
		End Try
	End Sub

	''' <summary>
	''' Every menu item added by AddMenuItems ends here. Application settings are reloaded before
	''' each action so the writers see current values. Only a sender whose type is exactly
	''' ToolStripMenuItem is handled. An action whose licence check fails does nothing and shows no
	''' message.
	''' </summary>
	Private Sub MenuItem_Click(sender As Object, e As EventArgs)
		Try
			If Not unEdExportMain.unEdService Is Nothing Then
				unEdExportMain.LoadApplicationSettings()

				If sender.GetType Is GetType(ToolStripMenuItem) Then
					Select Case CType(sender, ToolStripMenuItem).Name
						Case strBaseName + "_ExportToVectorFile"
							' The vector export is the only action open to more than one licence:
							' any of the three modules, or an application name containing the
							' checked token, is enough. Every other action needs HVDSP_Expert.
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) OrElse unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.Canalisation) OrElse unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.Water) OrElse unEdExportMain.unEdService.GetApplicationName.ToUpper.Contains("DESIRE") Then
								ExportToVectorFile()
							End If
						Case strBaseName + "_ExportXMLPrecastSewerManholes"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								ExportToXMLPrecastSewerManholesFile()
							End If
						Case strBaseName + "_ExportSWMM"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								ExportToSWMMFiles()
							End If
						Case strBaseName + "_ExportMOUSE"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								ExportToMOUSEFiles()
							End If
						Case strBaseName + "_ExportMikeUrban"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								ExportToMikeUrbanFile()
							End If
						Case strBaseName + "_ExportMikeUrbanSimpleXML"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								ExportMikeUrbanSimpleXML()
							End If
						Case strBaseName + "_ExportEpanet"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								' An empty file name makes ExportToEpanetFile show its own save
								' dialog. RunFunction is the route that passes a path directly.
								ExportToEpanetFile(String.Empty)
							End If

						' Resolves to "PlugIn_EXPORT_IMPORT_OBVEBEX_MU_FromObvebexToMU", the same string
						' AddMenuItems builds from strTTM + "_FromObvebexToMU". Both sides must
						' change together or the Tools item does nothing.
						Case strBaseName + "_IMPORT_OBVEBEX_MU_FromObvebexToMU"
							If unEdExportMain.unEdService.IsModuleLicenced(TypeLib.enumLicenceType.HVDSP_Expert) Then
								SynchronizeMikeUrbanFile()
							End If
					End Select
				End If

			End If
		Catch ex As Exception
			unEdExportMain.GlobalWriteError("unEdExport:MenuItem_Click", ex, sender.ToString)
		End Try
	End Sub

	''' <summary>
	''' Takes source tables, a target folder and a format from the list dialog and hands them to the
	''' GDAL or DXF writer. Nothing happens unless the dialog returns OK with at least one list
	''' entry selected and the folder exists. The output name depends on the selection mode: the
	''' chosen theme, the single table, a fixed multi-table name, or the selected map.
	''' </summary>
	Private Sub ExportToVectorFile()
		Try
			Dim ee As New unEdExportFrmList
			ee.ShowDialog()

            If ee.DialogResult = DialogResult.OK AndAlso ee.lstList.SelectedItems.Count > 0 Then
                Dim strPath As String = ee.txtPath.Text
                If strPath.Length > 0 AndAlso My.Computer.FileSystem.DirectoryExists(strPath) Then
                    Dim srcList As List(Of String) = Nothing
                    Dim strFile As String = String.Empty
                    Dim bSelectedOnly As Boolean = ee.SelectedOnly

                    If ee.rbTableByThema.Checked Then
                        srcList = ee.GetListOfSelectedData()
                        ' With no theme chosen the name stays empty, and a DXF export then
                        ' produces a file called only .dxf in the folder.
                        If ee.cmbTema.SelectedIndex > -1 Then
                            strFile = ee.cmbTema.SelectedItem.ToString
                        Else
                            strFile = String.Empty
                        End If
                    ElseIf ee.rbTable.Checked Then
                        srcList = ee.GetListOfSelectedData()
                        ' One table gives its own name, so selecting only pipes yields pipes.dxf
                        ' in DXF mode. Two or more tables share the fixed name below.
                        If srcList.Count = 1 Then
                            strFile = srcList(0)
                        Else
                            strFile = "obvebex4_multi_export"
                        End If
                    ElseIf ee.rbMap.Checked Then
                        ' In map mode the selected entry is a plan name. The tables exported are
                        ' whatever the service lists for that plan, not a table selection.
                        strFile = ee.lstList.SelectedItem.ToString
                        srcList = unEdExportMain.unEdService.GetListOfTableNamesInPlan(strFile)
                    End If

                    unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file"))
                    unEdExportMain.unEdService.StartProgress()
                    ' Redrawing stays suspended for the whole export and is switched back on after
                    ' the writer returns, or in the Catch when it throws.
                    unEdExportMain.unEdService.GlobalStopRedrawing = True

                    ' Only format indexes 0 and 1 write anything. Any other index skips the
                    ' writers but still reports the export as completed.
                    Select Case ee.cmbFormat.SelectedIndex
                        ' SHP is given the folder itself rather than a file path, together with an
                        ' empty name argument.
                        Case 0
                            'GDAL SHP
                            unEdExportByGdal.GeneralVectorDriverFileSave(strPath, srcList, "SHP", String.Empty, bSelectedOnly)
                        ' The DXF target is the folder joined with the derived name plus .dxf, so
                        ' C:\out and pipes give C:\out\pipes.dxf. DxfFilesWriting_UseGdal selects
                        ' the GDAL driver, which also receives the name. Otherwise SaveDXFFile is
                        ' called, and only its per-table branch passes the selected-only flag; the
                        ' theme and map branches pass False.
                        Case 1
                            'GDAL DXF
                            Dim strFullPath As String = My.Computer.FileSystem.CombinePath(strPath, strFile) + ".dxf"
                            If unEdExportMain.DxfFilesWriting_UseGdal Then
                                unEdExportByGdal.GeneralVectorDriverFileSave(strFullPath, srcList, "DXF", strFile, bSelectedOnly)
                            Else
                                If ee.rbTableByThema.Checked Then
                                    'podle temat
                                    sellaTiaExportDXF.SaveDXFFile(strFullPath, srcList, strFile, False)
                                ElseIf ee.rbTable.Checked Then
                                    'podle tabulky
                                    sellaTiaExportDXF.SaveDXFFile(strFullPath, srcList, String.Empty, bSelectedOnly)
                                ElseIf ee.rbMap.Checked Then
                                    sellaTiaExportDXF.SaveDXFFile(strFullPath, srcList, strFile, False)
                                End If
                            End If
                    End Select

                    unEdExportMain.unEdService.GlobalStopRedrawing = False
                    unEdExportMain.unEdService.EndProgress()
                    unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
                End If
            End If

            ' Close runs on every path that does not throw, including Cancel, an empty selection
            ' and a missing folder.
            ee.Close()
        Catch ex As Exception
            unEdExportMain.unEdService.GlobalStopRedrawing = False
            unEdExportMain.unEdService.EndProgress()
            unEdExportMain.GlobalWriteError("unEdExport:ExportToVectorFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the precast-manhole XML through unEdExportXML. An existing file at the chosen path is
    ''' deleted permanently first, showing only error dialogs. Unlike the other exports, this one
    ''' leaves redrawing switched on.
    ''' </summary>
    Private Sub ExportToXMLPrecastSewerManholesFile()
        Try
            'uložit jako
            Dim strFileName As String = unEdExportMain.ShowSaveFileDialogue(3)

            If strFileName.Length > 0 Then
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    FileIO.FileSystem.DeleteFile(strFileName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If

                ' The writer is chosen from the last four characters, upper-cased, so report.xml
                ' and REPORT.XML both match .XML. A path shorter than four characters makes
                ' Substring throw, and the catch logs it.
                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

				Select Case strZnac
					Case ".XML"
						unEdExportXML.SaveXMLPrecastSewerManholesFile(strFileName)
                End Select

                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If
        Catch ex As Exception
            unEdExportMain.unEdService.EndProgress()
            unEdExportMain.GlobalWriteError("unEdExport:ExportToXMLPrecastSewerManholesFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the XML export, plus GlobalStopRedrawing around the write, which the catch
    ''' clears again if the writer throws. Only an .inp target is written, with False as the
    ''' writer's second argument.
    ''' </summary>
    Private Sub ExportToSWMMFiles()
        Try
            'uložit jako
            Dim strFileName As String = unEdExportMain.ShowSaveFileDialogue(6)

            If strFileName.Length > 0 Then
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                unEdExportMain.unEdService.GlobalStopRedrawing = True
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    FileIO.FileSystem.DeleteFile(strFileName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If

                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                Select Case strZnac
                    Case ".INP"
                        unEdExportSWMM.SaveSWMM_INPFile(strFileName, False)
                End Select

                unEdExportMain.unEdService.GlobalStopRedrawing = False
                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If

        Catch ex As Exception
            unEdExportMain.unEdService.GlobalStopRedrawing = False
            unEdExportMain.unEdService.EndProgress()
            unEdExportMain.GlobalWriteError("unEdExport:ExportToSWMMFiles", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' One dialog accepts two target types, and the extension alone selects the writer: .und goes
    ''' to SaveUNDFile and .hgf to SaveHGFFile. Any other extension writes nothing.
    ''' </summary>
    Private Sub ExportToMOUSEFiles()
        Try
            'uložit jako
            Dim strFileName As String = unEdExportMain.ShowSaveFileDialogue(1)

            If strFileName.Length > 0 Then
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                unEdExportMain.unEdService.GlobalStopRedrawing = True
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    FileIO.FileSystem.DeleteFile(strFileName, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If

                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                Select Case strZnac
                    Case ".UND"
                        unEdExportMOUSE.SaveUNDFile(strFileName)
                    Case ".HGF"
                        unEdExportMOUSE.SaveHGFFile(strFileName)
                End Select

                unEdExportMain.unEdService.GlobalStopRedrawing = False
                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If

        Catch ex As Exception
            unEdExportMain.unEdService.GlobalStopRedrawing = False
            unEdExportMain.unEdService.EndProgress()
            unEdExportMain.GlobalWriteError("unEdExport:ExportToMOUSEFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Exports the whole model to a database file through the same writer that
    ''' SynchronizeMikeUrbanFile uses, with boolSynchronization set False to mark a full export.
    ''' Unlike the other exports, the existing file is not deleted first.
    ''' </summary>
    Private Sub ExportToMikeUrbanFile()
        Try
            Dim strFileName As String = unEdExportMain.ShowSaveFileDialogue(2)

            If strFileName.Length > 0 Then
                'all tables
                unEdExportMikeUrban.ExpSynch_Material = True
                unEdExportMikeUrban.ExpSynch_Profile = True
                unEdExportMikeUrban.ExpSynch_Node = True
                unEdExportMikeUrban.ExpSynch_NodeTopo = True
                unEdExportMikeUrban.ExpSynch_NodeGeometry = True
                unEdExportMikeUrban.ExpSynch_Link = True
                unEdExportMikeUrban.ExpSynch_LinkTopo = True
                unEdExportMikeUrban.ExpSynch_Weir = True
                unEdExportMikeUrban.ExpSynch_WeirTopo = True
                unEdExportMikeUrban.ExpSynch_WeirCurve = True
                unEdExportMikeUrban.ExpSynch_Orifice = True
                unEdExportMikeUrban.ExpSynch_OrificeTopo = True
                unEdExportMikeUrban.ExpSynch_Pump = True
                unEdExportMikeUrban.ExpSynch_PumpTopo = True
                unEdExportMikeUrban.ExpSynch_PumpCurve = True
                unEdExportMikeUrban.ExpSynch_Catchment = True
                unEdExportMikeUrban.ExpSynch_CatchmentTopo = True
                unEdExportMikeUrban.ExpSynch_PointInflow = True
                unEdExportMikeUrban.ExpSynch_PointInflowTopo = True

                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                unEdExportMain.unEdService.GlobalStopRedrawing = True

                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                Select Case strZnac
                    Case ".MDB"
                        unEdExportMikeUrban.boolSynchronization = False
                        unEdExportMikeUrban.SaveMikeUrbanPersonalDatabaseFile(strFileName)

                        ' The notice appears only after an .mdb write. Its two localized lines are
                        ' joined with CR LF.
                        MessageBox.Show(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_MU_1") + ChrW(13) + ChrW(10) + unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_MU_2"), unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Select

                unEdExportMain.unEdService.GlobalStopRedrawing = False
                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExport:ExportToMikeUrbanFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The selected-only question is asked only once the extension is known to be .xml, so any
    ''' other extension neither prompts nor writes.
    ''' </summary>
    Private Sub ExportMikeUrbanSimpleXML()
        Try
            'uložit jako
            Dim strFileName As String = unEdExportMain.ShowSaveFileDialogue(5)

            If strFileName.Length > 0 Then
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                unEdExportMain.unEdService.GlobalStopRedrawing = True

                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                Select Case strZnac
                    Case ".XML"
                        Dim boolSelectedOnly As Boolean = unEdExportMain.SaveSelectionOnly()
                        unEdExportMikeUrbanSimpleXML.SaveMikeUrbanSimpleXMLFile(strFileName, boolSelectedOnly)
                End Select

                unEdExportMain.unEdService.GlobalStopRedrawing = False
                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExport:ExportMikeUrbanSimpleXML", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the menu, which passes an empty name and the defaults, and by RunFunction, which
    ''' passes a path and, for its second function, a junction id and demand. With the defaults, the
    ''' empty id and 0 demand reach SaveEPANET_INPFile unchanged. An empty name opens the save
    ''' dialog, and cancelling it leaves the name empty so nothing happens.
    ''' </summary>
    Private Sub ExportToEpanetFile(ByVal strFileName As String, Optional ByVal junction_add_demand_id As String = "", Optional ByVal dDemand As Single = 0.0)
        Try

            If strFileName.Length < 1 Then
                'uložit jako
                strFileName = unEdExportMain.ShowSaveFileDialogue(4)
            End If

            If strFileName.Length > 0 Then
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + strFileName)
                unEdExportMain.unEdService.StartProgress()
                unEdExportMain.unEdService.GlobalStopRedrawing = True
                Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                Select Case strZnac
                    Case ".INP"
                        unEdExportEpanet.SaveEPANET_INPFile(strFileName, junction_add_demand_id, dDemand)
                End Select

                unEdExportMain.unEdService.GlobalStopRedrawing = False
                unEdExportMain.unEdService.EndProgress()
                unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"))
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExport:ExportToEpanetFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies selected parts of the model into an existing database file. The user is warned first,
    ''' then picks a target and the parts in a tree dialog. Each top-level node's check sets one
    ''' ExpSynch_ flag, and its children are read only when that parent is checked; otherwise the
    ''' child flags are forced False. The tree must contain every key used below, or the lookup
    ''' returns Nothing and the resulting exception is logged.
    ''' </summary>
    Private Sub SynchronizeMikeUrbanFile()
        Try
            MessageBox.Show(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_compress_MU_database_before_data_synchronization"), unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Dim ee As New unEdExportSynchroMU
            If ee.ShowDialog() = DialogResult.OK Then
                Dim strFileName As String = ee.tbTarget.Text

                'set SynchroList
                Dim tn As TreeNodeCollection = ee.tvSynchro.Nodes
                unEdExportMikeUrban.ExpSynch_Material = tn("material").Checked
                unEdExportMikeUrban.ExpSynch_Profile = tn("profile").Checked

                unEdExportMikeUrban.ExpSynch_Node = tn("node").Checked
                ' For example, with node checked and only node_topo ticked, NodeTopo becomes True
                ' and NodeGeometry False. With node unchecked, both are False whatever the
                ' children show.
                If unEdExportMikeUrban.ExpSynch_Node Then
                    unEdExportMikeUrban.ExpSynch_NodeTopo = tn("node").Nodes("node_topo").Checked
                    unEdExportMikeUrban.ExpSynch_NodeGeometry = tn("node").Nodes("node_geometry").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_NodeTopo = False
                    unEdExportMikeUrban.ExpSynch_NodeGeometry = False
                End If

                unEdExportMikeUrban.ExpSynch_Link = tn("link").Checked
                If unEdExportMikeUrban.ExpSynch_Link Then
                    unEdExportMikeUrban.ExpSynch_LinkTopo = tn("link").Nodes("link_topo").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_LinkTopo = False
                End If

                unEdExportMikeUrban.ExpSynch_Weir = tn("weir").Checked
                If unEdExportMikeUrban.ExpSynch_Weir Then
                    unEdExportMikeUrban.ExpSynch_WeirTopo = tn("weir").Nodes("weir_topo").Checked
                    unEdExportMikeUrban.ExpSynch_WeirCurve = tn("weir").Nodes("weir_curve").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_WeirTopo = False
                    unEdExportMikeUrban.ExpSynch_WeirCurve = False
                End If

                unEdExportMikeUrban.ExpSynch_Orifice = tn("orifice").Checked
                If unEdExportMikeUrban.ExpSynch_Orifice Then
                    unEdExportMikeUrban.ExpSynch_OrificeTopo = tn("orifice").Nodes("orifice_topo").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_OrificeTopo = False
                End If

                unEdExportMikeUrban.ExpSynch_Pump = tn("pump").Checked
                If unEdExportMikeUrban.ExpSynch_Pump Then
                    unEdExportMikeUrban.ExpSynch_PumpTopo = tn("pump").Nodes("pump_topo").Checked
                    unEdExportMikeUrban.ExpSynch_PumpCurve = tn("pump").Nodes("pump_curve").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_PumpTopo = False
                    unEdExportMikeUrban.ExpSynch_PumpCurve = False
                End If

                unEdExportMikeUrban.ExpSynch_Catchment = tn("catchment").Checked
                If unEdExportMikeUrban.ExpSynch_Catchment Then
                    unEdExportMikeUrban.ExpSynch_CatchmentTopo = tn("catchment").Nodes("catchment_topo").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_CatchmentTopo = False
                End If

                unEdExportMikeUrban.ExpSynch_PointInflow = tn("point_inflow").Checked
                If unEdExportMikeUrban.ExpSynch_PointInflow Then
                    unEdExportMikeUrban.ExpSynch_PointInflowTopo = tn("point_inflow").Nodes("point_inflow_topo").Checked
                Else
                    unEdExportMikeUrban.ExpSynch_PointInflowTopo = False
                End If

                ' The dialog is disposed once its values have been copied and before the write
                ' starts, so only strFileName and the static flags carry its choices forward.
                tn = Nothing
                ee.Dispose()
                ee = Nothing

                'open Mike Urban database
                If strFileName.Length > 0 _
                                AndAlso My.Computer.FileSystem.FileExists(strFileName) Then
                    ' The target must already exist. An empty or missing path ends the method
                    ' without any message.
                    unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_with_project") + strFileName)
                    unEdExportMain.unEdService.StartProgress()
                    unEdExportMain.unEdService.GlobalStopRedrawing = True

                    Dim strZnac As String = strFileName.Substring(strFileName.Length - 4).ToUpper

                    Select Case strZnac
                        Case ".MDB"
                            ' True tells the shared writer to synchronize into the existing
                            ' database instead of building the full export that
                            ' ExportToMikeUrbanFile requests with False.
                            unEdExportMikeUrban.boolSynchronization = True
                            unEdExportMikeUrban.SaveMikeUrbanPersonalDatabaseFile(strFileName)

                            MessageBox.Show(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_synchro_MU_1") + ChrW(13) + ChrW(10) + unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_synchro_MU_2") + ChrW(13) + ChrW(10) + unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_synchro_MU_3"), unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_export_attention"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Select

                    unEdExportMain.unEdService.GlobalStopRedrawing = False
                    unEdExportMain.unEdService.EndProgress()
                    unEdExportMain.unEdService.StatusValue("Synchronizace dokončena")
                End If
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("unEdExport:SynchronizeToMikeUrbanFile", ex, "")
        End Try
    End Sub

End Class
