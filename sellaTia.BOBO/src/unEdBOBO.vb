Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.BOBO.unEdBOBOMain
Imports System.IO
Imports System.Text


Public Class unEdBOBO
    Implements IPlugin

    Private strPluginName As String = "BOBO"
    ''' <summary>
    ''' MenuItem_Click matches the literal names "PlugIn_BOBO_Settings" and so on, so changing this
    ''' prefix means changing those Case strings too.
    ''' </summary>
    Private strBaseName As String = "PlugIn_BOBO" 'Must be unique!!!

    Public Sub New()
        'This is my plugin. It has a special place in all unEd. :-) 
        'In this place it is quite the only one active.

        If unEdService Is Nothing Then
            CreateInstanceOfUnEdService()
            If Not unEdService Is Nothing Then
                strPluginName = unEdService.GetLanguageCorrectTextOfItem("unEd.unEdMDIForm.PlugIn_BOBO.Text")

                ' Only the first MenuStrip on the main form gets the plugin menu.
                For Each ctrl As Control In unEdService.GetMainForm.Controls
                    If ctrl.GetType Is GetType(MenuStrip) Then
                        Call AddMenuItems(CType(ctrl, MenuStrip))
                        Exit For
                    End If
                Next

                Call LoadApplicationSettings()
            End If
        End If
    End Sub

    Public ReadOnly Property Name As String Implements IPlugin.Name
        Get
            Return strPluginName
        End Get
    End Property

    Public ReadOnly Property AssemblyName As String Implements IPlugin.AssemblyName
        Get
            Dim myAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
            ' Only the file name is returned, not the folder.
            Return My.Computer.FileSystem.GetFileInfo(myAssembly.Location).Name
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when context menu items were added. ExportAllTS returns False even after a
    ''' successful export.
    ''' </summary>
    Public Function RunFunction(function_name As String, ParamArray parameters() As Object) As Boolean Implements IPlugin.RunFunction
        Dim bFound As Boolean = False

        '***ATTENTION*** When you call some of functions below in other plugin as follows:
        'RunFunction(function_name, parameters) it returns True or False
        '(if the function is included in the plugin or not) 
        'The function result has to be delivered by unEd to other plugin. 
        'It has to be read inside class or module in other plugin as follows:
        'unEdService.GetReturnedValue() of the type that function delivers.
        If function_name.Equals("UpdateContextMenu_PlanForm_InfoMode") AndAlso parameters IsNot Nothing AndAlso parameters.Length = 2 Then
            '***DO NOT MODIFY*** If YOU DO NOT NEED TO ADD ITEMS TO CONTEXT MENU.
            'It is called from unEd.unEdChildWindowGIS.
            'With the help of this function the plugin may add its own items 
            'to existing context menu of intuitive elements in GIS window 
            'when it is running in Info-mode togle.
            '
            'Multiple feature selection can be parsed here. For every feature the menu item will be inserted.
            'This means that you can change the structure untill you reach the max limit of the size of context menu.
            '
            'The intention of this function is to add the plugin specific item into menu.
            'This means that the item will perform plugin specific task when it fires.
            'You need to write an event there (in this plugin only).
            Dim f As IFeature = CType(parameters(0), IFeature)

            If f IsNot Nothing Then
                Dim CurrentLocation As New structTSLocation(enumStructType.Node, f.sellaTiaID)
                ' The lookup below uses the type derived from the feature, not the Node
                ' placeholder passed to the constructor.
                CurrentLocation.StructType = GetStructTypeFromFeature(f)

                ' Features without stored results get no graph menu.
                If TSDataResult IsNot Nothing AndAlso TSDataResult.ContainsKey(CurrentLocation) Then
                    Dim cms As ContextMenuStrip = CType(parameters(1), ContextMenuStrip)

                    'Insert your items here
                    'Firstly add menu...
                    If cms IsNot Nothing Then
                        'Firstly create level1 menu
                        Dim level1 As New ToolStripMenuItem("_ShowGraphOfTS")
                        'Secondly add unique name
                        level1.Name = strBaseName & "_ShowGraphOfTS"
                        'Thirdly add caption
                        level1.Text = unEdService.GetLanguageCorrectTextOfItem($"unEd.BOBO.{level1.Name}.Text")

                        With level1.DropDownItems
                            For i As Integer = 0 To TSDataResult(CurrentLocation).TSType.Count - 1
                                .Add(TSDataResult(CurrentLocation).TSType(i).ToString)
                                ' The item name must stay the enum's ToString, because
                                ' MenuItem_Click turns it back into enumTSType with Enum.TryParse.
                                .Item(.Count - 1).Name = TSDataResult(CurrentLocation).TSType(i).ToString
                                .Item(.Count - 1).Tag = f 'Kvuli tomu, aby se jiz jednou pouzil GetActualFeature
                                AddHandler .Item(.Count - 1).Click, AddressOf Me.MenuItem_Click 'Local handler
                            Next
                        End With

                        'Fifthly add item to menu
                        cms.Items.Add(level1)

                        'final
                        bFound = True
                    End If
                End If
            End If
        ElseIf function_name.Equals("ExportAllTS") AndAlso TSDataResult IsNot Nothing AndAlso parameters IsNot Nothing AndAlso parameters.Length = 1 Then
            '![API No. 99]
            'This function has one parameter (String) that represents the folder 
            'that works as a root in hierarchy of result data.
            ExportAllTSResults(parameters(0).ToString)
        End If

        Return bFound
    End Function

    Public Function Event_MouseDown(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean Implements IPlugin.Event_MouseDown
        'You need to check the working mode
        '(e.g. If mode = enumWorkingMode.DetailMode AndAlso list_of_tables.Contains(unEdService.SelTableName) Then)
        'Under the condition in above, you can assign feature as follows:
        'e(?) = unEdService.get_Feature(unEdService.SelTableName, unEdService.SelfeatureID)
        'e(?) changes depending on what assignment you are doing at present.

        'unEd has a global mouse cursor which is set to 'Hand' in visible window (-the one that is GIS) 
        'in this special case.
        'In your code you have to check if the selected (active) plugin deals with the mouse for drawing/editing elements on the map 
        'or not.
        'e.g.:
        '    If Plugin_Name.Equals(unEdService.SelPlugin) Then 
        '        CheckEditingOrDrawing = True
        '    Else
        '        CheckEditingOrDrawing = False
        '    End If
        'You have to use this condition also in next three following functions: MouseMove, MouseUp and RedrawForeground.
        '
        'It is not important for this special case to check the condition for edit and draw. BOBO does not do it.

        Return False
    End Function

    ''' <summary>
    ''' This plugin neither draws nor edits on the map, so every mouse and redraw event returns
    ''' False.
    ''' </summary>
    Public Function Event_MouseMove(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean Implements IPlugin.Event_MouseMove

        Return False
    End Function

    Public Function Event_MouseUp(sender As Object, e As MouseEventArgs, mode As enumWorkingMode, no_pixels_in_m As Double, coor As unEdPoint, list_of_tables As List(Of String)) As Boolean Implements IPlugin.Event_MouseUp

        Return False
    End Function

    Public Function RedrawBackground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean Implements IPlugin.RedrawBackground

        Return False
    End Function

    Public Function RedrawForeground(hDc As Graphics, drawRect As Rectangle, canvasZoomRect As Rectangle, canvasMarginXY As Point, canvasScaleRate As Double) As Boolean Implements IPlugin.RedrawForeground

        Return False
    End Function

#Region "Menu Items"

    Private Sub AddMenuItems(ms As MenuStrip)
        Try
            ' Removing any earlier menu with the same key keeps repeated setup from showing the
            ' plugin twice.
            If ms.Items.ContainsKey(strBaseName) Then
                ms.Items.RemoveByKey(strBaseName)
            End If
            Dim mnu1 As New ToolStripMenuItem

            'Hladina
            mnu1 = New ToolStripMenuItem
            mnu1.Name = strBaseName
            mnu1.Text = strPluginName

            'Hladina - Porovnání TS (monitoring x výpočet)
            If mnu1.DropDownItems.ContainsKey(strBaseName & "_TSComparing") Then
                mnu1.DropDownItems.RemoveByKey(strBaseName & "_TSComparing")
            End If
            With mnu1.DropDownItems
                .Add("Porovnání TS (monitoring x výpočet)", Nothing, AddressOf MenuItem_Click)
                .Item(.Count - 1).Name = strBaseName & "_TSComparing"
            End With

            'Hladina - Kanalizace
            If mnu1.DropDownItems.ContainsKey(strBaseName & "_Kanal") Then
                mnu1.DropDownItems.RemoveByKey(strBaseName & "_Kanal")
            End If
            Dim mnuKanalizace = CType(mnu1.DropDownItems.Add("Kanalizace"), Global.System.Windows.Forms.ToolStripMenuItem)
            mnu1.DropDownItems.Item(mnu1.DropDownItems.Count - 1).Name = strBaseName & "_Kanal"

            'Hladina - Vodovod
            If mnu1.DropDownItems.ContainsKey(strBaseName & "_Voda") Then
                mnu1.DropDownItems.RemoveByKey(strBaseName & "_Voda")
            End If
            Dim mnuVodovod = CType(mnu1.DropDownItems.Add("Vodovod"), Global.System.Windows.Forms.ToolStripMenuItem)
            mnu1.DropDownItems.Item(mnu1.DropDownItems.Count - 1).Name = strBaseName & "_Voda"

            'kanalizace
            With mnuKanalizace.DropDownItems
                'Kanal-Nastaveni
                .Add("Nastavení", Nothing, AddressOf MenuItem_Click)
                .Item(.Count - 1).Name = strBaseName & "_Settings"
                'Kanal-Standardni vyhodnoceni
                .Add("Standardní vyhodnocení", Nothing, AddressOf MenuItem_Click)
                .Item(.Count - 1).Name = strBaseName & "_StandardEvaluation"
                'Kanal-Výpočet přetížení
                .Add("Výpočet přetížení", Nothing, AddressOf MenuItem_Click)
                .Item(.Count - 1).Name = strBaseName & "_Overloading"
            End With

            'Vodovod - EPANET analysis
            With mnuVodovod.DropDownItems
                .Add("Analýza EPANET", Nothing, AddressOf MenuItem_Click)
                .Item(.Count - 1).Name = strBaseName & "_EPANET_Analysis"
            End With

            'Insert 'Hladina' behind 'GIS'
            Dim idx = ms.Items.IndexOfKey("mnuGIS")
            ' IndexOfKey returns -1 when "mnuGIS" is missing, so idx + 1 = 0 puts the menu first.
            ms.Items.Insert((idx + 1), mnu1)
        Catch ex As Exception
            ' An exception before the Insert leaves the main menu without the plugin entry. It is
            ' only logged.
            GlobalWriteError("unEdBOBO:AddMenuItems", ex, "")
        End Try
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As EventArgs)
        Try
            ' Every menu action, including the graphs, is ignored unless the service reports
            ' module 31 as licensed.
            If Not unEdService Is Nothing AndAlso unEdService.IsModuleLicenced(31) Then
                If sender.GetType Is GetType(ToolStripMenuItem) Then
                    Select Case CType(sender, ToolStripMenuItem).Name
                        Case "PlugIn_BOBO_Settings"
                            Dim f_Settings As New sellaTiaBOBOSettings
                            f_Settings.ShowDialog(unEdService.GetMainForm())
                        Case "PlugIn_BOBO_StandardEvaluation"
                            Dim f_standard As New unEdBOBOStandard
                            f_standard.ShowDialog(unEdService.GetMainForm())
                        Case "PlugIn_BOBO_Overloading"
                            Dim f_OverloadingStd As New unEdBOBOMPS
                            f_OverloadingStd.ShowDialog(unEdService.GetMainForm())
                        Case "PlugIn_BOBO_TSComparing"
                            Dim f_TSCompare As New unEdBOBOTSCompare
                            f_TSCompare.ShowDialog(unEdService.GetMainForm())
                        Case "PlugIn_BOBO_EPANET_Analysis"
                            Dim f_EpanetAnalysis As New unEdBOBOEpanetAnalysis
                            f_EpanetAnalysis.ShowDialog(unEdService.GetMainForm())

                        ' Graph items reach this branch only because their enum names never equal
                        ' one of the fixed names above.
                        Case Else 'This is created dynamically
                            Dim tsMainGraphItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

                            If Not tsMainGraphItem.Tag Is Nothing Then
                                Dim f_Feature As IFeature = CType(tsMainGraphItem.Tag, IFeature)

                                If Not f_Feature Is Nothing Then
                                    Dim menuTSType As enumTSType = enumTSType.MOUSE_NodeWaterLevel
                                    ' If the name does not parse, nothing is shown. The starting
                                    ' value is only a placeholder for TryParse.
                                    If System.Enum.TryParse(tsMainGraphItem.Name, menuTSType) AndAlso TSDataResult IsNot Nothing Then
                                        Dim f_ViewTSGraph As New unEdBOBOGraph
                                        ' If the series cannot be loaded, the form is disposed
                                        ' unshown. Otherwise it opens modeless, so several graphs
                                        ' can stay open next to the main form.
                                        If f_ViewTSGraph.SetTSDataResult(f_Feature, menuTSType) Then
                                            UpdateLanguageOfForm(f_ViewTSGraph) 'door to unEd and usage of plugin property value: unEdService.LanguageCode 
                                            f_ViewTSGraph.Show(unEdService.GetMainForm())
                                        Else
                                            f_ViewTSGraph.Dispose()
                                            f_ViewTSGraph = Nothing
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                End If
            End If
        Catch ex As Exception
            ' The menu item's text goes to the log, so the failing action can be identified.
            GlobalWriteError("unEdBOBO:MenuItem_Click", ex, sender.ToString)
        End Try
    End Sub

#End Region

    Private Sub ExportAllTSResults(strPath As String)
        ' A relative path is resolved against the process's current directory.
        strPath = Path.GetFullPath(strPath)

        If strPath.Length > 0 AndAlso TSDataResult IsNot Nothing AndAlso TSTimeResult IsNot Nothing Then
            Dim stbIssues As New StringBuilder
            stbIssues.AppendLine(String.Format("{0}{3}{1}{3}{2}", "StructType", "StructureName", "TSType", vbTab))
            Dim strNewPath As String = String.Empty

            For Each item_pair As KeyValuePair(Of structTSLocation, clsResultTSData) In TSDataResult
                For j As Integer = 0 To item_pair.Value.TSType.Count - 1
                    ' The output layout is root\StructType\TSType\StructName.txt. The folder is
                    ' created even when no file ends up in it.
                    strNewPath = Path.Combine(strPath, item_pair.Key.StructType.ToString, item_pair.Value.TSType(j).ToString)
                    If Not Directory.Exists(strNewPath) Then
                        Directory.CreateDirectory(strNewPath)
                    End If

                    ' Empty series are listed in the issues file. Non-empty series whose feature
                    ' is no longer found are skipped without being listed.
                    If item_pair.Value.TSData(j).Count > 0 Then
                        If CheckItemPairPresenceInDataSet(item_pair) Then
                            'Ukládáme
                            SaveResultTSIntoTextFile(strNewPath, j, item_pair)
                        End If
                    Else
                        stbIssues.AppendLine(String.Format("{0}{3}{1}{3}{2}", item_pair.Key.StructType.ToString, item_pair.Key.StructName, item_pair.Value.TSType(j).ToString, vbTab))
                    End If
                Next
            Next

            ' The issues file is overwritten on every export and is written even when it holds
            ' only the header row.
            Using issues As New StreamWriter(Path.Combine(strPath, "_Error_ExportAllTSResults.txt"))
                issues.Write(stbIssues.ToString)
                issues.Close()
            End Using
            stbIssues.Clear()
        End If
    End Sub

    Private Function CheckItemPairPresenceInDataSet(item_pair As KeyValuePair(Of structTSLocation, clsResultTSData)) As Boolean
        ' Only the first TSType of the entry picks the table set. Values above 99 are looked up in
        ' the v_ tables, all others in the k_ tables and povodi, so every TSType of one entry must
        ' fall on the same side of 99. It is called only from inside the loop over TSType, so
        ' index 0 exists.
        If Convert.ToInt32(item_pair.Value.TSType(0)) > 99 Then
            ' A StructType without a Case here leaves the function at its default False, and its
            ' series are not saved.
            Select Case item_pair.Key.StructType
                Case enumStructType.Node
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("v_uzel", item_pair.Key.StructName)
                    ' A Node that is not in v_uzel is accepted when found in v_nadrz.
                    If Not CheckItemPairPresenceInDataSet Then
                        'try again
                        CheckItemPairPresenceInDataSet = DoesFeatureExist("v_nadrz", item_pair.Key.StructName)
                    End If
                Case enumStructType.Link
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("v_potrubi", item_pair.Key.StructName)
                Case enumStructType.Pump
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("v_cerpadlo", item_pair.Key.StructName)
            End Select
        Else
            Select Case item_pair.Key.StructType
                Case enumStructType.Node
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("k_uzel", item_pair.Key.StructName)
                Case enumStructType.Link
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("k_usek", item_pair.Key.StructName)
                Case enumStructType.Weir
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("k_preliv", item_pair.Key.StructName)
                Case enumStructType.Pump
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("k_cerpadlo", item_pair.Key.StructName)
                Case enumStructType.Orifice
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("k_otvor", item_pair.Key.StructName)
                Case enumStructType.Catchment
                    CheckItemPairPresenceInDataSet = DoesFeatureExist("povodi", item_pair.Key.StructName)
            End Select
        End If
    End Function

    Private Function DoesFeatureExist(table_name As String, feature_name As String) As Boolean
        DoesFeatureExist = False
        ' Empty names give False without touching any table.
        If table_name.Length > 0 AndAlso feature_name.Length > 0 Then
            Dim f_Table As IFeatureTable = unEdService.Table(table_name)
            If f_Table IsNot Nothing AndAlso Not f_Table.Feature(feature_name) Is Nothing Then
                DoesFeatureExist = True
            End If
        End If
    End Function

    Private Sub SaveResultTSIntoTextFile(strPath As String, ts_index As Integer, item_pair As KeyValuePair(Of structTSLocation, clsResultTSData))
        Dim filePath As String = Path.Combine(strPath, String.Concat(item_pair.Key.StructName, ".txt"))
        If File.Exists(filePath) Then
            File.Delete(filePath)
        End If
        Dim sb As New StringBuilder
        sb.AppendLine(String.Format("{0}{2}{1}", "TIME", item_pair.Key.StructName, vbTab))
        ' All series share TSTimeResult, so each TSData(ts_index) must have at least
        ' TSTimeResult.Count values.
        For j As Integer = 0 To TSTimeResult.Count - 1
            ' Times are stored as OLE Automation dates and written as day.month.year with 24-hour
            ' time. Values are formatted with the current culture.
            sb.AppendLine(String.Format("{0:dd.MM.yyyy HH:mm:ss}{2}{1}", DateTime.FromOADate(TSTimeResult.Item(j)), item_pair.Value.TSData(ts_index).Item(j), vbTab))
        Next

        Using dataToSave As New StreamWriter(filePath)
            dataToSave.Write(sb.ToString)
            dataToSave.Close()
        End Using
        sb.Clear()
    End Sub

End Class
