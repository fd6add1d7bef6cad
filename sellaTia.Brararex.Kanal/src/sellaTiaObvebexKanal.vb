' Connects a sewer-network editing module to the host application through the IPlugin interface.
' Only the first instance to run the constructor, while the shared service is still unset, creates
' that service, reads a localized plugin name, adds menus and toolbar buttons to the main form and
' loads the module settings. Every added menu item and button shares one click handler, which
' picks its action from the item's Name, so the names built from strBaseName link the UI to the
' actions. The host then calls RunFunction, the mouse events and the redraw methods. RunFunction
' and MouseUp open object dialogs for the four sewer tables, and RedrawBackground draws crossing
' points from a shared list, converting their coordinates to pixels.
Imports sellaTia.TypeLib

''' <summary>
''' Trida pro napojeni na Hlavni program pro Brararex - Kanal
''' </summary>
''' <remarks></remarks>
Public Class sellaTiaObvebexKanal
    Implements IPlugin

    ''' <summary>
    ''' Default display name. The constructor replaces it with localized text when the service is
    ''' created, so Name returns this default only if that step is skipped.
    ''' </summary>
    Private strPluginName As String = "BraraRex - kanalizace"         'default name of plugin
    ''' <summary>
    ''' Prefix for the Name of every menu item, toolbar and button this class creates. The same
    ''' strings are used to remove earlier copies and as Select Case keys in
    ''' ButtonAndMenuItem_Click, so a change here must keep both in step.
    ''' </summary>
    Private strBaseName As String = "PlugIn_OBVEBEX_KANAL"
    ''' <summary>
    ''' pole nazvu tabulek, ktere mohou byt editovany dialogem
    ''' </summary>
    ''' <remarks></remarks>
    Private arrTableNameDialogue() As String = {"k_uzel", "k_usek", "k_cerpadlo", "k_preliv"}

    ''' <summary>
    ''' Inicializace vlastni tridy pro napojeni
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Dim ctrl As Control
        Dim tsAdd As ToolStrip
        Dim NewX As Integer
        ' The UI is set up only while the shared service is still Nothing. A second instance finds
        ' it already set and adds nothing, which keeps the host from showing duplicate menus and
        ' buttons.
        If sellaTiaObvebexMain.sellaTiaService Is Nothing Then
            'inicializace funkci ve vzdalene tride typelib
            sellaTiaObvebexMain.CreateInstanceOfSellaTiaService()
            'prevzeti id pluginu
            If Not sellaTiaObvebexMain.sellaTiaService Is Nothing Then
                'prevezme z XML id tohoto pluginu pro lokalizaci
                strPluginName = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(String.Format("unEd.unEdMDIForm.{0}.Text", strBaseName))
                'add objects (Menu, ToolStrip) to MainForm
                For Each ctrl In sellaTiaObvebexMain.sellaTiaService.GetMainForm.Controls
                    ' GetType Is compares exact types, so a subclass of MenuStrip, ToolStrip or
                    ' Panel on the main form is not matched and gets no items.
                    If ctrl.GetType Is GetType(MenuStrip) Then
                        AddMenuItems(CType(ctrl, MenuStrip))
                    ElseIf ctrl.GetType Is GetType(ToolStrip) Then
                        AddButtonItems(CType(ctrl, ToolStrip))
                    ElseIf ctrl.GetType Is GetType(Panel) AndAlso ctrl.Name.Equals("PanelForToolStrips") AndAlso ctrl.HasChildren Then
                        ' Any toolbar left from an earlier run is removed before the new one is
                        ' built, so the panel never holds two toolbars with this name.
                        If ctrl.Controls.ContainsKey(strBaseName) Then
                            ctrl.Controls.RemoveByKey(strBaseName)
                        End If
                        ' NewX becomes the Left of the first remaining child plus the widths of
                        ' all children. For example, with children at Left 3 and widths 100 and
                        ' 80, NewX is 183, placing the new toolbar just after them. If removal
                        ' emptied the panel, NewX stays 0.
                        NewX = 0
                        If ctrl.HasChildren Then
                            NewX = ctrl.Controls(0).Left
                        End If
                        For Each c In ctrl.Controls
                            NewX += CType(c, Control).Width
                        Next
                        ' The plugin's own toolbar gets the same buttons that AddButtonItems adds
                        ' to each ToolStrip found directly on the main form.
                        tsAdd = New ToolStrip()
                        tsAdd.Name = strBaseName
                        AddButtonItems(tsAdd)
                        tsAdd.Dock = DockStyle.None
                        tsAdd.AutoSize = True
                        ctrl.Controls.Add(tsAdd)
                        ' Top and Left are set after Add, with Dock set to None, so the panel
                        ' keeps the toolbar at this manual position instead of docking it.
                        tsAdd.Top = 0
                        tsAdd.Left = NewX
                    End If
                Next
                'nastaveni prav a vypocitani hodnot v modulu
                sellaTiaObvebexMain.LoadApplicationSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Jmeno zavislostiho programu (IPlugin.Name)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String Implements TypeLib.IPlugin.Name
        Get
            Return strPluginName
        End Get
    End Property

    ''' <summary>
    ''' Jmeno DLL souboru programu (IPlugin.AssemblyName)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AssemblyName() As String Implements TypeLib.IPlugin.AssemblyName
        Get
            ' Returns only the file name of the loaded plugin assembly, with its extension and
            ' without its folder.
            Dim dllName As String = Reflection.Assembly.GetExecutingAssembly.Location
            Return My.Computer.FileSystem.GetFileInfo(dllName).Name
        End Get
    End Property

    ''' <summary>
    ''' Provadeni funkci zavislostoho programu (IPlugin.RunFunction)
    ''' </summary>
    ''' <param name="function_name">nazev funkce</param>
    ''' <param name="parameters">vstupni parametry funkce</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunFunction(ByVal function_name As String, ByVal ParamArray parameters() As Object) As Boolean Implements TypeLib.IPlugin.RunFunction
        ' Handles three string commands from the host. Any other name, a wrong number of
        ' parameters, a table not in arrTableNameDialogue or an empty feature id returns False
        ' without doing anything.
        Dim bReturnValue As Boolean = False
        Dim strTableName As String
        Dim strFeatureID As String
        Dim k_profil As Integer
        ' Expects a table name and a feature id. Every open longitudinal profile form is refreshed
        ' before the dialog for that object, so both show the edited data.
        If function_name.Equals("UpdateData_FromPropertyGrid") Then
            'IN: line_table_name, feature_id
            If parameters IsNot Nothing AndAlso parameters.Count = 2 Then
                ' parameters(0) must not be Nothing, because ToString is called on it before the
                ' table check.
                strTableName = parameters(0).ToString
                If arrTableNameDialogue.Contains(strTableName) Then
                    strFeatureID = parameters(1).ToString
                    ' An empty id returns False, so nothing is refreshed.
                    If strFeatureID.Length > 0 Then
                        'refresh Longitudinal section charts
                        sellaTiaObvebexMain.RefreshAllLongProfForms()
                        'refresh Dialogues
                        sellaTiaObvebexMain.RefreshDialogueOfObject(strTableName, strFeatureID)
                        bReturnValue = True
                    End If
                End If
            End If

        ElseIf function_name.Equals("CanBeEditedByDialogue") Then
            ' Answers only whether the given table is one of the four that the dialogs handle. No
            ' data is read.
            If parameters IsNot Nothing AndAlso parameters.Count = 1 Then
                'vrati true, pokud tabulka muze byt editovana pomoci dialogu
                strTableName = parameters(0).ToString
                If arrTableNameDialogue.Contains(strTableName) Then
                    bReturnValue = True
                End If
            End If

        ElseIf function_name.Equals("EditByDialogue") Then
            If parameters IsNot Nothing AndAlso parameters.Count = 2 Then
                strTableName = parameters(0).ToString
                If arrTableNameDialogue.Contains(strTableName) Then
                    strFeatureID = parameters(1).ToString
                    If strFeatureID.Length > 0 Then
                        ' The feature's Index is taken from the id lookup and then used to fetch
                        ' the feature by position. The dialog is opened with that position, not
                        ' with the id.
                        k_profil = sellaTiaObvebexMain.sellaTiaService.Table(strTableName).Feature(strFeatureID).Index
                        ' The dialog opens only if the feature at that position has the same
                        ' sellaTiaID. If the index and the id do not match, the method returns
                        ' False and shows nothing.
                        If sellaTiaObvebexMain.sellaTiaService.Table(strTableName).Features(k_profil).sellaTiaID.Equals(strFeatureID) Then
                            sellaTiaObvebexMain.ShowDialogueOfObject(strTableName, k_profil)
                            bReturnValue = True
                        End If
                    End If
                End If
            End If
        End If
        ' True means the command was handled.
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Provadeni uzivatelskeho prikazu (IPlugin.Event_MouseDown)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <param name="mode"></param>
    ''' <param name="no_pixels_in_m"></param>
    ''' <param name="coor"></param>
    ''' <param name="list_of_tables"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Event_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As TypeLib.unEdPoint, ByVal list_of_tables As System.Collections.Generic.List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseDown
        ' Mouse-down is not used. False leaves the click to the host.
        Return False 'kliknuti neni zpracovano
    End Function

    ''' <summary>
    ''' Provadeni uzivatelskeho prikazu (IPlugin.Event_MouseMove)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <param name="mode"></param>
    ''' <param name="no_pixels_in_m"></param>
    ''' <param name="coor"></param>
    ''' <param name="list_of_tables"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Event_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As TypeLib.unEdPoint, ByVal list_of_tables As System.Collections.Generic.List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseMove
        'reakce na MouseMove-pozice kurzoru
        Return False 'kliknuti neni zpracovano
    End Function

    ''' <summary>
    ''' Provadeni uzivatelskeho prikazu (IPlugin.Event_MouseUp)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <param name="mode">sellaTiaTypeLib.enumWorkingMode.PlugInEditData (21)</param>
    ''' <param name="no_pixels_in_m"></param>
    ''' <param name="coor"></param>
    ''' <param name="list_of_tables"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Event_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As TypeLib.unEdPoint, ByVal list_of_tables As System.Collections.Generic.List(Of String)) As Boolean Implements TypeLib.IPlugin.Event_MouseUp
        ' In info mode, a left-button release looks for the nearest object within a tolerance of 5
        ' screen pixels. The tables are tried in the fixed order nodes, pipes, pumps, weirs, and
        ' the first hit opens its dialog and ends the search, so a node overlapping a pipe always
        ' wins.
        Dim distance As Double
        Dim p1 As unEdPoint
        Dim distance_in_m As Double
        Dim bReturnValue As Boolean = False
        Dim search_id As Integer

        Try
            If Not sellaTiaObvebexMain.sellaTiaService Is Nothing Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If mode = enumWorkingMode.wmInfo Then
                        ' 5 pixels converted to map metres. At 10 pixels per metre the tolerance
                        ' is 0.5 m. A no_pixels_in_m of 0 gives an infinite tolerance in Double
                        ' arithmetic instead of an error.
                        distance_in_m = 5 / no_pixels_in_m
                        p1 = New unEdPoint()
                        search_id = -1
                        '
                        distance = 1000 * distance_in_m
                        ' distance was set to 1000 times the tolerance, so a table missing from
                        ' list_of_tables can never pass the distance test below.
                        If list_of_tables.Contains("k_uzel") Then
                            distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("k_uzel", coor, distance_in_m, p1, search_id, False)
                        End If
                        ' Both conditions are required: closer than the tolerance and a valid
                        ' index. Only then is the object's dialog opened and the click reported as
                        ' handled.
                        If distance < distance_in_m AndAlso search_id > -1 Then
                            sellaTiaObvebexMain.ShowDialogueOfObject("k_uzel", search_id)
                            bReturnValue = True
                        Else
                            '
                            distance = 1000 * distance_in_m
                            ' search_id is reset before each table, so an index left from an
                            ' earlier table cannot pass the > -1 test.
                            search_id = -1
                            If list_of_tables.Contains("k_usek") Then
                                distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("k_usek", coor, distance_in_m, p1, search_id, False)
                            End If
                            If distance < distance_in_m AndAlso search_id > -1 Then
                                sellaTiaObvebexMain.ShowDialogueOfObject("k_usek", search_id)
                                bReturnValue = True
                            Else
                                '
                                distance = 1000 * distance_in_m
                                search_id = -1
                                If list_of_tables.Contains("k_cerpadlo") Then
                                    distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("k_cerpadlo", coor, distance_in_m, p1, search_id, False)
                                End If
                                If distance < distance_in_m AndAlso search_id > -1 Then
                                    sellaTiaObvebexMain.ShowDialogueOfObject("k_cerpadlo", search_id)
                                    bReturnValue = True
                                Else
                                    '
                                    distance = 1000 * distance_in_m
                                    search_id = -1
                                    If list_of_tables.Contains("k_preliv") Then
                                        distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("k_preliv", coor, distance_in_m, p1, search_id, False)
                                    End If
                                    If distance < distance_in_m AndAlso search_id > -1 Then
                                        sellaTiaObvebexMain.ShowDialogueOfObject("k_preliv", search_id)
                                        bReturnValue = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception is logged and the method returns the value reached so far, usually
            ' False, so the host keeps working.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaBrararex:Event_MouseUp", ex, "")
        End Try
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Kresleni do mapkoveho platna na pozadi (IPlugin.RedrawBackground)
    ''' </summary>
    ''' <param name="hDc"></param>
    ''' <param name="drawRect"></param>
    ''' <param name="canvasZoomRect"></param>
    ''' <param name="canvasMarginXY"></param>
    ''' <param name="canvasScaleRate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RedrawBackground(ByVal hDc As Graphics, ByVal drawRect As Drawing.Rectangle, ByVal canvasZoomRect As Drawing.Rectangle, ByVal canvasMarginXY As Point, ByVal canvasScaleRate As Double) As Boolean Implements TypeLib.IPlugin.RedrawBackground
        Try
            ' Crossing points are drawn only when the shared flag is set and their bounding box
            ' overlaps the visible area. This skips the per-point conversion when nothing could be
            ' visible.
            If sellaTiaObvebexMain.bDrawCrossingPoints Then
                If CrossingPointsIntersectsCanvasZoomRectangle(canvasZoomRect) Then
                    RedrawCrossingPoints(hDc, drawRect, canvasZoomRect, canvasMarginXY, canvasScaleRate)
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexKanal:RedrawBackground", ex, "")
        End Try
        ' Always returns False, whether or not anything was drawn.
        Return False
    End Function

    ''' <summary>
    ''' Kresleni do mapkoveho platna na popredi (IPlugin.RedrawForeground)
    ''' </summary>
    ''' <param name="hDc"></param>
    ''' <param name="drawRect"></param>
    ''' <param name="canvasZoomRect"></param>
    ''' <param name="canvasMarginXY"></param>
    ''' <param name="canvasScaleRate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RedrawForeground(ByVal hDc As Graphics, ByVal drawRect As Drawing.Rectangle, ByVal canvasZoomRect As Drawing.Rectangle, ByVal canvasMarginXY As Drawing.Point, ByVal canvasScaleRate As Double) As Boolean Implements TypeLib.IPlugin.RedrawForeground
        ' The plugin draws nothing in the foreground layer.
        Return False
    End Function

    ''' <summary>
    ''' Builds this plugin's items in the host's mnuEdit, mnuView and mnuTools menus. Each item's
    ''' key is removed first, so a repeated call replaces items rather than duplicating them. New
    ''' items are placed relative to the host separators mnuEditSeparator, mnuViewSeparator and
    ''' mnuToolsSeparator.
    ''' </summary>
    Private Sub AddMenuItems(ByVal ms As MenuStrip)
        Dim owner_menu As ToolStripMenuItem
        Dim item_sys As ToolStripMenuItem
        Dim separator As String
        Dim i As Integer
        Dim item_write As ToolStripMenuItem
        Dim itmColl As ToolStripItemCollection
        Dim item_read As ToolStripMenuItem
        Dim item_tools As ToolStripMenuItem
        Dim itmTrench As ToolStripItemCollection
        Try
            'vkladani submenu do hlavniho menu
            owner_menu = CType(ms.Items.Item("mnuEdit"), ToolStripMenuItem)
            ' An error anywhere here, such as a missing host menu, goes to the Catch. The
            ' remaining items are then not added, and the error is logged.
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_Materials") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_Materials")
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_Data") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_Data")
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_Trench") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_Trench")
            ' IndexOfKey returns -1 if the separator is missing. Insert(-1) then throws, which
            ' ends the method through the Catch.
            i = owner_menu.DropDownItems.IndexOfKey("mnuEditSeparator")
            item_sys = New ToolStripMenuItem("Materiály", Nothing, AddressOf ButtonAndMenuItem_Click)
            item_sys.Name = strBaseName & "_Materials"
            owner_menu.DropDownItems.Insert(i, item_sys)
            item_sys = New ToolStripMenuItem("Relační data", Nothing, AddressOf ButtonAndMenuItem_Click)
            item_sys.Name = strBaseName & "_Data"
            owner_menu.DropDownItems.Insert(i, item_sys)
            ' All three inserts use the same index, so each one pushes the last one down. The
            ' final order is new separator, Relační data, Materiály, then mnuEditSeparator.
            owner_menu.DropDownItems.Insert(i, New ToolStripSeparator())


            separator = "mnuEditSeparator"
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_Edit_Kanal") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_Edit_Kanal")
            ' The index is read again because the three inserts above moved the separator down by
            ' three.
            i = owner_menu.DropDownItems.IndexOfKey(separator)
            'insert item
            item_write = New ToolStripMenuItem("Kanalizace")
            item_write.Name = strBaseName & "_Edit_Kanal"
            ' i + 1 places the Kanalizace submenu directly below the host separator.
            owner_menu.DropDownItems.Insert(i + 1, item_write)
            'get collection of items
            itmColl = item_write.DropDownItems
            'add works
            itmColl.Add("Šachty", Nothing, AddressOf ButtonAndMenuItem_Click)
            ' Add appends at the end, so Count - 1 is the item just added. Its Name is the key
            ' ButtonAndMenuItem_Click uses to choose the action.
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Nodes"
            itmColl.Add("Potrubí", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Lines"
            itmColl.Add("Čerpadla", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Pumps"
            itmColl.Add("Přelivy", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Weirs"
            itmColl.Add(New ToolStripSeparator())
            itmColl.Add("Uživatelské profily", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Profiles"
            itmColl.Add("Stoky", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Sewers"

            ' View menu gets a Kanalizace submenu below mnuViewSeparator with one entry for the
            ' longitudinal profile of the selection.
            owner_menu = CType(ms.Items.Item("mnuView"), ToolStripMenuItem)
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_View_Kanal") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_View_Kanal")
            separator = "mnuViewSeparator"
            i = owner_menu.DropDownItems.IndexOfKey(separator)
            'insert item
            item_read = New ToolStripMenuItem("Kanalizace")
            item_read.Name = strBaseName & "_View_Kanal"
            owner_menu.DropDownItems.Insert(i + 1, item_read)
            'get collection of items
            itmColl = item_read.DropDownItems
            'add works
            itmColl.Add("Podélný profil výběru", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_LongProfOfSelection"
            ' Tools menu: Data report and a separator are inserted above mnuToolsSeparator, in the
            ' same reversed-insert way as in the Edit menu.
            owner_menu = CType(ms.Items("mnuTools"), ToolStripMenuItem)
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_DataReport") Then _
                               owner_menu.DropDownItems.RemoveByKey(strBaseName & "_DataReport")
            separator = "mnuToolsSeparator"
            i = owner_menu.DropDownItems.IndexOfKey(separator)
            item_write = New ToolStripMenuItem("Data report", Nothing, AddressOf ButtonAndMenuItem_Click)
            item_write.Name = strBaseName & "_DataReport"
            owner_menu.DropDownItems.Insert(i, item_write)
            owner_menu.DropDownItems.Insert(i, New ToolStripSeparator())

            'insert item
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_Tools_Kanal") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_Tools_Kanal")
            If owner_menu.DropDownItems.ContainsKey(strBaseName & "_ToolsTrench") Then _
                owner_menu.DropDownItems.RemoveByKey(strBaseName & "_ToolsTrench")
            separator = "mnuToolsSeparator"
            ' Re-read because the two inserts above moved the separator.
            i = owner_menu.DropDownItems.IndexOfKey(separator)
            'insert item
            item_tools = New ToolStripMenuItem("Kanalizace")
            item_tools.Name = strBaseName & "_Tools_Kanal"
            owner_menu.DropDownItems.Insert(i + 1, item_tools)
            'get collection of items
            itmColl = item_tools.DropDownItems

            itmColl.Add("Výběry dat", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Selection"
            itmColl.Add("Dialog funkcí", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Tools"
            ' Křížení gets no click handler and only opens its two sub-items. The cast assumes the
            ' drop-down creates a ToolStripMenuItem for a text-only Add.
            Dim smCrossing = CType(itmColl.Add("Křížení"), ToolStripMenuItem)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Crossing"
            smCrossing.DropDownItems.Add("Nastavení", Nothing, AddressOf ButtonAndMenuItem_Click)
            smCrossing.DropDownItems.Item(smCrossing.DropDownItems.Count - 1).Name = strBaseName & "_Crossing_Settings"
            smCrossing.DropDownItems.Add("Výpočet", Nothing, AddressOf ButtonAndMenuItem_Click)
            smCrossing.DropDownItems.Item(smCrossing.DropDownItems.Count - 1).Name = strBaseName & "_Crossing_Calc"
            itmColl.Add(New ToolStripSeparator())
            itmColl.Add("Nastavení", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Settings"
            itmColl.Add("Kontroly", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_DataCheck"
            itmColl.Add("Výpočty", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmColl.Item(itmColl.Count - 1).Name = strBaseName & "_Computation"

            item_tools = New ToolStripMenuItem("Výkopy")
            item_tools.Name = strBaseName & "_ToolsTrench"
            ' Inserted at the same i + 1 as Kanalizace, so Výkopy ends up above it, directly under
            ' the separator.
            owner_menu.DropDownItems.Insert(i + 1, item_tools)
            'get collection of items
            itmTrench = item_tools.DropDownItems

            itmTrench.Add("Editor", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmTrench.Item(itmTrench.Count - 1).Name = strBaseName & "_TrenchDialogue"
            itmTrench.Add("Výpočty", Nothing, AddressOf ButtonAndMenuItem_Click)
            itmTrench.Item(itmTrench.Count - 1).Name = strBaseName & "_TrenchComputation"

        Catch ex As Exception
            ' Errors are logged under this method's name and are not thrown again, so the
            ' constructor continues with the other controls.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexKanal:AddMenuItems", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a split button and three image buttons to the given toolbar. The constructor calls it
    ''' for each ToolStrip on the main form and for the plugin's own toolbar, so the same names can
    ''' exist on several toolbars.
    ''' </summary>
    Private Sub AddButtonItems(ByVal ts As ToolStrip)
        Dim itemSysSplit As ToolStripSplitButton
        Dim itemSysCollBla As ToolStripItem
        Dim itemSys As ToolStripItem

        Try
            'toolstrip
            itemSysSplit = New ToolStripSplitButton("XXXXXXXXXX", Nothing, AddressOf ButtonAndMenuItem_Click)
            itemSysSplit.Name = strBaseName & "_sewersystem"
            itemSysSplit.ToolTipText = itemSysSplit.Text
            itemSysSplit.DisplayStyle = ToolStripItemDisplayStyle.Text

            itemSysCollBla = itemSysSplit.DropDownItems.Add("Výběry dat", Nothing, AddressOf ButtonAndMenuItem_Click)
            itemSysCollBla.Name = strBaseName & "_Selection"
            itemSysCollBla.ToolTipText = itemSysCollBla.Text
            itemSysCollBla.DisplayStyle = ToolStripItemDisplayStyle.Text

            itemSysCollBla = itemSysSplit.DropDownItems.Add("Dialog funkcí", Nothing, AddressOf ButtonAndMenuItem_Click)
            itemSysCollBla.Name = strBaseName & "_Tools"
            itemSysCollBla.ToolTipText = itemSysCollBla.Text
            itemSysCollBla.DisplayStyle = ToolStripItemDisplayStyle.Text

            itemSysCollBla = itemSysSplit.DropDownItems.Add("Nastavení", Nothing, AddressOf ButtonAndMenuItem_Click)
            itemSysCollBla.Name = strBaseName & "_Settings"
            itemSysCollBla.ToolTipText = itemSysCollBla.Text
            itemSysCollBla.DisplayStyle = ToolStripItemDisplayStyle.Text

            ts.Items.Add(itemSysSplit)
            ts.Items.Add(New ToolStripSeparator())

            ' Removes an earlier button with this name from this toolbar only, so repeated calls
            ' do not pile up duplicates.
            If ts.Items.ContainsKey(strBaseName & "_Nodes") Then _
                ts.Items.RemoveByKey(strBaseName & "_Nodes")
            ' ToolStrip.Items.Add with text, image and handler creates a ToolStripButton. That is
            ' one of the three sender types the click handler accepts. The text is kept as the
            ' tooltip while only the image is shown.
            ts.Items.Add("Šachty", My.Resources.info_edit_node.ToBitmap, AddressOf ButtonAndMenuItem_Click)
            itemSys = ts.Items(ts.Items.Count - 1)
            itemSys.Name = strBaseName & "_Nodes"
            itemSys.ToolTipText = itemSys.Text
            itemSys.DisplayStyle = ToolStripItemDisplayStyle.Image
            If ts.Items.ContainsKey(strBaseName & "_Lines") Then _
                ts.Items.RemoveByKey(strBaseName & "_Lines")
            ts.Items.Add("Potrubí", My.Resources.info_edit_pipe.ToBitmap, AddressOf ButtonAndMenuItem_Click)
            itemSys = ts.Items(ts.Items.Count - 1)
            itemSys.Name = strBaseName & "_Lines"
            itemSys.ToolTipText = itemSys.Text
            itemSys.DisplayStyle = ToolStripItemDisplayStyle.Image

            ts.Items.Add(New ToolStripSeparator())

            If ts.Items.ContainsKey(strBaseName & "_LongProfOfSelection") Then _
                ts.Items.RemoveByKey(strBaseName & "_LongProfOfSelection")
            ts.Items.Add("Podélný profil výběru kanalizace", My.Resources.long_prof_sew.ToBitmap, AddressOf ButtonAndMenuItem_Click)
            itemSys = ts.Items(ts.Items.Count - 1)
            itemSys.Name = strBaseName & "_LongProfOfSelection"
            itemSys.ToolTipText = itemSys.Text
            itemSys.DisplayStyle = ToolStripItemDisplayStyle.Image

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexKanal:AddButtonItems", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared click handler for every menu item and button this class creates. The action is chosen
    ''' from the sender's Name. Nothing happens if the service is missing or the module licence
    ''' check fails.
    ''' </summary>
    Private Sub ButtonAndMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strSender As String
        Dim dlg As sellaTiaObvebexSelection
        Dim dlgT As sellaTiaObvebexTools

        Try
            ' IsModuleLicenced is checked on every click, not once at startup, so a change in the
            ' licence takes effect without rebuilding the UI.
            If sellaTiaObvebexMain.sellaTiaService IsNot Nothing AndAlso sellaTiaObvebexMain.sellaTiaService.IsModuleLicenced(30) Then
                'ziskani jmena polozky
                strSender = String.Empty
                ' Exact type matching means a sender of any other type leaves strSender empty, and
                ' the click is ignored.
                If sender.GetType Is GetType(ToolStripMenuItem) Then
                    strSender = CType(sender, ToolStripMenuItem).Name
                ElseIf sender.GetType Is GetType(ToolStripButton) Then
                    strSender = CType(sender, ToolStripButton).Name
                ElseIf sender.GetType Is GetType(ToolStripSplitButton) Then
                    strSender = CType(sender, ToolStripSplitButton).Name
                End If

                If strSender.Length > 0 Then
                    'vykonani akce podle jmena
                    Select Case strSender
                        Case strBaseName & "_sewersystem"
                            ' Only the split button uses this name, so the cast cannot fail here.
                            ' The click only opens the drop-down.
                            CType(sender, ToolStripSplitButton).ShowDropDown()
                        Case strBaseName & "_Nodes", strBaseName & "_Lines", strBaseName & "_Pumps", strBaseName & "_Weirs"
                            ' Passes the item name itself, not a table name, with -1 as the object
                            ' index.
                            sellaTiaObvebexMain.ShowDialogueOfObject(strSender, -1)
                        Case strBaseName & "_Materials"
                            Dim dlgMat As sellaTia.Common.sellaTiaMaterial
                            dlgMat = New sellaTia.Common.sellaTiaMaterial()
                            dlgMat.Name = "sellaTiaMaterial"
                            ' Modeless windows are shown with the main form as owner and are not
                            ' disposed here. Closing a form opened with Show disposes it.
                            dlgMat.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_Profiles"
                            Dim dlgPrl As sellaTia.Common.sellaTiaProfileData
                            dlgPrl = New sellaTia.Common.sellaTiaProfileData()
                            dlgPrl.Name = "sellaTiaProfileData"
                            dlgPrl.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_Sewers"
                            Dim dlgStk As sellaTiaObvebexSewer
                            dlgStk = New sellaTiaObvebexSewer()
                            dlgStk.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_Data"
                            Dim dlgRKD As sellaTia.Common.sellaTiaRelationData
                            dlgRKD = New sellaTia.Common.sellaTiaRelationData()
                            dlgRKD.Name = "sellaTiaRelationData"
                            dlgRKD.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_TrenchDialogue"
                            Dim dlgSep As sellaTia.Common.unEdTrench
                            dlgSep = New sellaTia.Common.unEdTrench()
                            dlgSep.Name = "unEdTrench"
                            dlgSep.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_TrenchComputation"
                            Dim cd As sellaTia.Common.CommonData
                            cd = New sellaTia.Common.CommonData()
                            cd.TrenchesComputation()
                        Case strBaseName & "_Selection"
                            dlg = New sellaTiaObvebexSelection()
                            ' Modal dialogs block until closed and are disposed straight after,
                            ' because ShowDialog does not dispose the form.
                            dlg.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                            dlg.Dispose()
                        Case strBaseName & "_Settings"
                            Dim dlgSt As unEdObvebexSettings
                            dlgSt = New unEdObvebexSettings()
                            dlgSt.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                            dlgSt.Dispose()
                        Case strBaseName & "_DataCheck"
                            Dim dlgCh As unEdObvebexDataCheck
                            dlgCh = New unEdObvebexDataCheck()
                            dlgCh.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                            dlgCh.Dispose()
                        Case strBaseName & "_Tools"
                            dlgT = New sellaTiaObvebexTools()
                            dlgT.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                            dlgT.Dispose()
                        Case strBaseName & "_Crossing_Settings"
                            Dim dlgCr As sellaTia.Common.unEdCrossing
                            dlgCr = New sellaTia.Common.unEdCrossing()
                            dlgCr.Name = "unEdCrossing"
                            dlgCr.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                        Case strBaseName & "_Crossing_Calc"
                            ' Runs the crossing computation in the shared module directly, with no
                            ' dialog.
                            sellaTiaObvebexMain.RunCrossingComputation()
                        Case strBaseName & "_Computation"
                            Dim dlgVp As unEdObvebexComputation
                            dlgVp = New unEdObvebexComputation()
                            dlgVp.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm)
                            dlgVp.Dispose()
                        Case strBaseName & "_DataReport"
                            sellaTiaObvebexMain.CommonData.ShowSpreadsheetOfDataReport()
                        Case strBaseName & "_LongProfOfSelection"
                            Call sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection()
                    End Select
                End If
            End If
        Catch ex As Exception
            ' sender.ToString is added to the log so the failing item can be told apart.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexKanal:ButtonAndMenuItem_Click", ex, sender.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Bounding-box test of all crossing points against the zoom rectangle. The rectangle is in
    ''' units 100 times the point coordinates, so its edges are divided by 100. Bottom is treated as
    ''' the lower Y limit and Top as the upper, as in PointInCanvasZoomRectangle. A null or empty
    ''' list returns False.
    ''' </summary>
    Private Function CrossingPointsIntersectsCanvasZoomRectangle(ByVal canvasZoomRect As Rectangle) As Boolean
        If sellaTiaObvebexMain.ListOfCrossingPoints IsNot Nothing AndAlso sellaTiaObvebexMain.ListOfCrossingPoints.Count > 0 Then
            ' For example, with Left = 50000 the visible area starts at X = 500. If the largest
            ' point X is 480, every point lies to the left, so nothing is drawn.
            If sellaTiaObvebexMain.ListOfCrossingPoints.Max(Function(cp) cp.point.X) < canvasZoomRect.Left / 100 Then
                Return False
            ElseIf sellaTiaObvebexMain.ListOfCrossingPoints.Max(Function(cp) cp.point.Y) < canvasZoomRect.Bottom / 100 Then
                Return False
            ElseIf sellaTiaObvebexMain.ListOfCrossingPoints.Min(Function(cp) cp.point.X) > canvasZoomRect.Right / 100 Then
                Return False
            ElseIf sellaTiaObvebexMain.ListOfCrossingPoints.Min(Function(cp) cp.point.Y) > canvasZoomRect.Top / 100 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converts all crossing points to pixels, then draws a red circle with a red cross over it for
    ''' each point inside the zoom rectangle. Points outside it are skipped even though they were
    ''' converted.
    ''' </summary>
    Private Sub RedrawCrossingPoints(ByVal hDc As Graphics, ByVal drawRect As Drawing.Rectangle, ByVal canvasZoomRect As Drawing.Rectangle, ByVal canvasMarginXY As Drawing.Point, ByVal canvasScaleRate As Double)
        Dim apiPoint() As Drawing.Point = Nothing
        Dim PointsCount As Integer = RecalculateCrossingPointsToPoints(apiPoint, canvasZoomRect, canvasMarginXY, canvasScaleRate)
        Dim crossR As Rectangle
        Dim i As Integer

        ' The pixel array is indexed in step with the shared list. Drawing goes ahead only if both
        ' have the same length, so a list that changed after conversion is not drawn with
        ' mismatched indexes.
        If PointsCount > 0 AndAlso PointsCount = sellaTiaObvebexMain.ListOfCrossingPoints.Count Then
            ' 6 by 6 pixel box for a circle of radius 3. Only X and Y are changed per point. For a
            ' point at pixel (135, 270) the box starts at (132, 267).
            crossR = Rectangle.FromLTRB(-3, -3, 3, 3)
            For i = 0 To PointsCount - 1
                If PointInCanvasZoomRectangle(sellaTiaObvebexMain.ListOfCrossingPoints(i).point, canvasZoomRect) Then
                    crossR.X = apiPoint(i).X - 3
                    crossR.Y = apiPoint(i).Y - 3
                    hDc.DrawEllipse(Pens.Red, crossR)
                    ' The two diagonals run 5 pixels out from the centre, so the cross reaches
                    ' past the circle. For (135, 270) they go from (130, 265) to (140, 275) and
                    ' from (130, 275) to (140, 265).
                    hDc.DrawLine(Pens.Red, apiPoint(i).X - 5, apiPoint(i).Y - 5, apiPoint(i).X + 5, apiPoint(i).Y + 5)
                    hDc.DrawLine(Pens.Red, apiPoint(i).X - 5, apiPoint(i).Y + 5, apiPoint(i).X + 5, apiPoint(i).Y - 5)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills apiPoint with one pixel position per crossing point, in list order, and returns the
    ''' array length. The caller uses that length to check that it matches the list.
    ''' </summary>
    Private Function RecalculateCrossingPointsToPoints(ByRef apiPoint() As Point, ByVal canvasZoomRect As Drawing.Rectangle, ByVal canvasMarginXY As Drawing.Point, ByVal canvasScaleRate As Double) As Integer
        Dim icp As Integer
        Dim i As Integer

        icp = sellaTiaObvebexMain.ListOfCrossingPoints.Count
        If icp > 0 Then
            icp -= 1
            ' ReDim takes the upper bound, so for 4 points icp is lowered to 3 and the array holds
            ' 4 elements.
            ReDim apiPoint(icp)
            For i = 0 To icp
                ' apiPoint(i).X and .Y are array elements passed ByRef, so the conversion writes
                ' straight into the array.
                RecalculateUnitsToPixels(sellaTiaObvebexMain.ListOfCrossingPoints(i).point.X, sellaTiaObvebexMain.ListOfCrossingPoints(i).point.Y, apiPoint(i).X, apiPoint(i).Y, canvasZoomRect, canvasMarginXY, canvasScaleRate)
            Next
        Else
            ' An upper bound of -1 makes an empty array, so the method returns 0 and the caller
            ' draws nothing.
            ReDim apiPoint(-1)
        End If
        Return apiPoint.Length
    End Function

    ''' <summary>
    ''' Scales a point by 100 into zoom-rectangle units, subtracts the rectangle's left or top edge,
    ''' multiplies by the scale rate and adds the margin. Y is taken from Top downward because
    ''' screen Y grows downward.
    ''' </summary>
    Private Sub RecalculateUnitsToPixels(ByVal dblX As Double, ByVal dblY As Double, ByRef px As Integer, ByRef py As Integer, ByVal canvasZoomRect As Rectangle, ByVal canvasMarginXY As Point, ByVal canvasScaleRate As Double)
        Dim dbl_px As Double
        Dim dbl_py As Double
        '
        dbl_px = canvasMarginXY.X + canvasScaleRate * (100 * dblX - canvasZoomRect.Left)
        ' CInt rounds to the nearest integer, with halves going to the even value, so 134.5
        ' becomes 134.
        px = CInt(dbl_px)
        '
        dbl_py = canvasMarginXY.Y + canvasScaleRate * (canvasZoomRect.Top - 100 * dblY)
        py = CInt(dbl_py)
    End Sub

    ''' <summary>
    ''' Inclusive test in point units, with each rectangle edge divided by 100. A point exactly on
    ''' an edge counts as inside. Bottom must not exceed Top for any point to pass.
    ''' </summary>
    Private Function PointInCanvasZoomRectangle(ByVal p As unEdPoint, ByVal canvasZoomRect As Rectangle) As Boolean
        Return (canvasZoomRect.Left / 100 <= p.X AndAlso p.X <= canvasZoomRect.Right / 100) AndAlso _
               (canvasZoomRect.Bottom / 100 <= p.Y AndAlso p.Y <= canvasZoomRect.Top / 100)
    End Function

End Class
