' Adds a set of import commands to a host application and runs them. The constructor creates the
' shared service held in unEdImportMain and builds menu entries in the host's main menu strip.
' Each entry's Name sends a click back through MenuItem_Click to one private import routine. Most
' file routines follow the same steps: ask for a file, set a status text, start progress, set
' GlobalStopRedrawing, pass the path to a reader chosen by extension, then clear the flag, usually
' call Redraw, end progress and report completion. RunFunction runs the same vector-file import
' without dialogs for a caller that already has a path.
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' Implements the host's plugin interface. The mouse and redraw members do nothing and return
''' False, so only the menu commands and RunFunction carry out work.
''' </summary>
Public Class unEdImport
  Implements sellaTia.TypeLib.IPlugin

  ''' <summary>
  ''' Caption of the plugin's top menu item. It keeps this fixed text unless the constructor is the
  ''' one that creates the shared service, so an instance built after that reports the fixed text
  ''' through Name.
  ''' </summary>
  Private strPluginName As String = "DATA IMPORT"
  ''' <summary>
  ''' Key of the plugin's File submenu and prefix of every child item Name. MenuItem_Click matches
  ''' clicks against this prefix plus a suffix, so the builder and the dispatcher both follow a
  ''' change made here.
  ''' </summary>
  Private strBaseName As String = "PlugIn_IMPORT"

  ''' <summary>
  ''' Returns name of the plugin
  ''' </summary>
  Public ReadOnly Property Name() As String Implements sellaTia.TypeLib.IPlugin.Name
    Get
      ' Returns whatever caption the constructor left in place, either the localized text or the
      ' initial fixed one.
      Return strPluginName
    End Get
  End Property

  ''' <summary>
  ''' Returns the assembly file name of the plugin
  ''' </summary>
  Public ReadOnly Property AssemblyName() As String Implements sellaTia.TypeLib.IPlugin.AssemblyName
    Get
      ' Location is the full path of the assembly running this code.
      Dim strAssemblyPath As String = Reflection.Assembly.GetExecutingAssembly().Location
      ' Keeps only the file name and extension, so the value does not depend on the folder the
      ' plugin was loaded from. Assigning to the property name sets its return value.
      AssemblyName = My.Computer.FileSystem.GetFileInfo(strAssemblyPath).Name
    End Get
  End Property

  ''' <summary>
  ''' Creates new instance of the object and initialize the object
  ''' </summary>
  Public Sub New()
    ' Only the construction that finds no shared service initializes anything. Later instances
    ' skip service creation and menu building, so the constructor never adds the menu twice.
    If unEdImportMain.unEdService Is Nothing Then

      'Inicializace sluzeb pluginu a vlozeni pluginu do hlavniho menu aplikace
      unEdImportMain.CreateInstanceOfUnEdService()
      ' If creation failed, the service is still Nothing and the constructor leaves with no
      ' localized caption and no menu. MenuItem_Click checks for this case and ignores clicks.
      If unEdImportMain.unEdService Is Nothing Then
        ' Leaving here also skips the search for the menu strip below.
        Exit Sub
      End If

      ' zjisteni retezce pro menu aplikace
      strPluginName = unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.unEdMDIForm.PlugIn_IMPORT.Text")

      ' Searches only the direct child controls of the host's main form. A menu strip placed
      ' inside a panel or other container is not found, and no items are added.
      For Each ctrl As Control In unEdImportMain.unEdService.GetMainForm().Controls
        ' The type test is exact, so an instance of a class derived from MenuStrip does not match.
        If ctrl.GetType Is GetType(MenuStrip) Then
          AddMenuItems(CType(ctrl, MenuStrip))
          ' Stops after the first matching strip, so a form with several strips gets the plugin
          ' items only once.
          Exit Sub
        End If
      Next

    End If
  End Sub

  ''' <summary>
  ''' Runs a function of the plugin
  ''' </summary>
  Public Function RunFunction(ByVal function_name As String, ByVal ParamArray parameters() As Object) As Boolean Implements sellaTia.TypeLib.IPlugin.RunFunction

    ' "IMPORT" is the only recognised command, compared case-sensitively. Any other name falls
    ' through to the final Return False.
    Select Case function_name
      Case "IMPORT"
        ' Expects exactly three values: the file path, the data source type as an integer, and the
        ' coordinate-system flag. For example, ("IMPORT", "roads.dxf", 0, True) is accepted. Two
        ' or four values return False without touching the service.
        If parameters.Count = 3 Then
          Dim strFileName As String = parameters(0).ToString
          ' The integer is converted with CInt and then cast to enumDataSourceType. A number that
          ' matches no defined member is still cast without an error.
          Dim DataSrcType As sellaTia.TypeLib.enumDataSourceType = CType(CInt(parameters(1)), sellaTia.TypeLib.enumDataSourceType)
          ' This flag is passed through to the reader unchanged. ImportVectorFile, by contrast,
          ' always passes True.
          Dim ImportCoorSystem As Boolean = CBool(parameters(2))
          ' An empty path returns False with no status message.
          If strFileName.Length > 0 Then
            ' A path that does not name an existing file also returns False with no status change.
            If My.Computer.FileSystem.FileExists(strFileName) Then
              Dim fiFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
              ' The localized status text is followed directly by the file name, with no
              ' separator. The menu routines insert ": " at this point.
              unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_file") & _
                                                     fiFileInfo.Name)
              unEdImportMain.unEdService.StartProgress()
              ' The flag is set before the reader runs and cleared after it returns. The progress
              ' calls cover the same span.
              unEdImportMain.unEdService.GlobalStopRedrawing = True
              ' When DxfFilesReading_UseGdal is set, every extension, DXF included, goes to the
              ' general driver reader. Otherwise only the DXF extension takes the dedicated
              ' reader.
              If unEdImportMain.DxfFilesReading_UseGdal Then
                unEdImportByGDAL.GeneralVectorDriverFileOpen(strFileName, DataSrcType, ImportCoorSystem)
              Else
                ' Extension includes the leading dot and is upper-cased here. "plan.Dxf" gives
                ' ".DXF" and reaches the DXF reader, while "plan.shp", or a file with no extension
                ' (an empty string), goes to the general reader.
                Select Case fiFileInfo.Extension.ToUpper
                  Case ".DXF" : unEdImportDXF.OpenDXFFile(strFileName, DataSrcType, ImportCoorSystem)
                  Case Else : unEdImportByGDAL.GeneralVectorDriverFileOpen(strFileName, DataSrcType, ImportCoorSystem)
                End Select
              End If
              ' The flag is cleared and progress ended in the same order as the menu routines, but
              ' with no Redraw call on this path.
              unEdImportMain.unEdService.GlobalStopRedrawing = False
              unEdImportMain.unEdService.EndProgress()
              unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
              ' True means a reader was called for an existing file. Whatever that reader achieved
              ' is not checked here.
              Return True
            End If
          End If
        End If
    End Select

    ' Reached for unknown commands, wrong parameter counts, empty paths and missing files.
    Return False

  End Function

  ''' <summary>
  ''' Handles the mouse down event
  ''' </summary>
  Public Function Event_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As sellaTia.TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As sellaTia.TypeLib.unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseDown
    ' Mouse input is not handled. Every call returns False without reading its arguments.
    Return False
  End Function

  ''' <summary>
  ''' Handles the mouse move event
  ''' </summary>
  Public Function Event_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As sellaTia.TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As sellaTia.TypeLib.unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseMove
    ' Same as the mouse-down handler: nothing is done and False is returned.
    Return False
  End Function

  ''' <summary>
  ''' Handles the mouse up event
  ''' </summary>
  Public Function Event_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mode As sellaTia.TypeLib.enumWorkingMode, ByVal no_pixels_in_m As Double, ByVal coor As sellaTia.TypeLib.unEdPoint, ByVal list_of_tables As List(Of String)) As Boolean Implements sellaTia.TypeLib.IPlugin.Event_MouseUp
    ' Same as the other mouse handlers: nothing is done and False is returned.
    Return False
  End Function

  ''' <summary>
  ''' Redraw the background
  ''' </summary>
  Public Function RedrawBackground(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As System.Drawing.Rectangle, ByVal canvasZoomRect As System.Drawing.Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double) As Boolean Implements sellaTia.TypeLib.IPlugin.RedrawBackground
    ' Draws nothing on the background and returns False.
    Return False
  End Function

  ''' <summary>
  ''' Redraw foreground
  ''' </summary>
  Public Function RedrawForeground(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As System.Drawing.Rectangle, ByVal canvasZoomRect As System.Drawing.Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double) As Boolean Implements sellaTia.TypeLib.IPlugin.RedrawForeground
    ' Draws nothing on the foreground and returns False.
    Return False
  End Function

#Region "BASE PLUGIN SETTINGS"

  ''' <summary>
  ''' Adds menu items
  ''' </summary>
  Private Sub AddMenuItems(ByVal ms As MenuStrip)
    ' Any exception while building the menus is logged and swallowed. Items inserted before the
    ' failure stay in place, and the constructor is not interrupted.
    Try

      ' Removing entries with the plugin key first, both on the strip and under File, lets the
      ' method run again without stacking duplicate submenus.
      If ms.Items.ContainsKey(strBaseName) Then ms.Items.RemoveByKey(strBaseName)

      ' menu soubor \ import
      Dim mnuFile As ToolStripMenuItem = CType(ms.Items("mnuFile"), ToolStripMenuItem)

      ' The host must provide a top item keyed "mnuFile". Without it, mnuFile is Nothing, this
      ' line throws, and the Catch logs the error with no menu added.
      If mnuFile.DropDownItems.ContainsKey(strBaseName) Then mnuFile.DropDownItems.RemoveByKey(strBaseName)
      ' The submenu is filled with all of its children first and inserted into File only at the
      ' end.
      Dim mnuPlugIn As New ToolStripMenuItem()
      mnuPlugIn.Name = strBaseName
      mnuPlugIn.Text = strPluginName
      'plugin menu import
      mnuPlugIn.DropDownItems.Add("Vektorový soubor", Nothing, AddressOf Me.MenuItem_Click)
      ' The item just appended is the last one, so Count - 1 reaches it to set its Name. Each Name
      ' must equal a Case label in MenuItem_Click, or clicking the item does nothing.
      mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportVectorFile"
      mnuPlugIn.DropDownItems.Add("Textový soubor", Nothing, AddressOf Me.MenuItem_Click)
      mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportTextFile"
      mnuPlugIn.DropDownItems.Add("LandXML", Nothing, AddressOf Me.MenuItem_Click)
      mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportLandXML"
      mnuPlugIn.DropDownItems.Add("Personální geodatabáze", Nothing, AddressOf Me.MenuItem_Click)
      mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportGeodatabase"

      ' The host's application name decides which extra entries appear.
      Dim strApplicationName As String = unEdImportMain.unEdService.GetApplicationName

      ' The application name, compared case-insensitively, decides the extra items. The BRARAREX
      ' and PATOK sets exclude each other.
      If strApplicationName.ToUpper.Contains("BRARAREX") Then
        ' The first item of this group needs only the name match, not the license check or
        ' companion plugins below.
        mnuPlugIn.DropDownItems.Add("Data BraraRex", Nothing, AddressOf Me.MenuItem_Click)
        mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportObvebex"

        'CREATE IMPORT MENU FOR SP BRARAREX
        If unEdImportMain.unEdService.IsModuleLicenced(30) Then
          ' Seven entries hang on this one companion plugin, plus an eighth that also needs the
          ' executable checked below.
          If unEdImportMain.unEdService.GetPlugIn("sellaTia.Brararex.Kanal.dll") IsNot Nothing Then
            mnuPlugIn.DropDownItems.Add("Data SWMM", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportSWMM"
            mnuPlugIn.DropDownItems.Add("Data MOUSE", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportMOUSE"
            mnuPlugIn.DropDownItems.Add("Data MikeUrban", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportMikeUrban"
            mnuPlugIn.DropDownItems.Add("MikeUrban Simple XML", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportMikeUrbanSimpleXML"
            mnuPlugIn.DropDownItems.Add("Databáze SewerGEMS", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportSewerGemsSQLite"
            mnuPlugIn.DropDownItems.Add("ZALBETOR sewer pipes survey data", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportZALBETORSewerSurveyData"
            mnuPlugIn.DropDownItems.Add("ZALBETOR cross-section survey data", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportZALBETORCanalSurveyData"

            mnuPlugIn.DropDownItems.Add("Data MIKE11", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportMIKE11"
            ' The path is built from the folder holding this assembly, plus a subfolder and an
            ' executable name.
            Dim strAssemblyPath As String = Reflection.Assembly.GetExecutingAssembly().Location
            Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strAssemblyPath)
            strAssemblyPath = My.Computer.FileSystem.CombinePath(fiFileInfoKOM.DirectoryName, "mike.sdk\sellaTia.M1D.exe")
            ' The result-file entry is added only if that executable exists when the menu is
            ' built. A file placed there later does not appear until the menu is rebuilt.
            If My.Computer.FileSystem.FileExists(strAssemblyPath) Then
              mnuPlugIn.DropDownItems.Add("Mike1D result files", Nothing, AddressOf Me.MenuItem_Click)
              mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportMike1DResult"
            End If
          End If

          ' This single entry depends on a different companion plugin, checked on its own, so
          ' either group can appear without the other.
          If unEdImportMain.unEdService.GetPlugIn("sellaTia.Brararex.Voda.dll") IsNot Nothing Then
            mnuPlugIn.DropDownItems.Add("Data EPANET", Nothing, AddressOf Me.MenuItem_Click)
            mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportEPANET"
          End If
        End If
      ElseIf strApplicationName.ToUpper.Contains("PATOK") Then
        ' This branch is reached only when the first token is absent. A name containing both
        ' tokens gets only the first set.
        mnuPlugIn.DropDownItems.Add("Data HEC-RAS", Nothing, AddressOf Me.MenuItem_Click)
        mnuPlugIn.DropDownItems(mnuPlugIn.DropDownItems.Count - 1).Name = strBaseName & "_ImportHecRas"
      End If

      ' vlozeni polozky pluginu do menu
      Dim intPos As Int32 = -1
      ' The separator is created only once. It goes right after the "mnuFileSaveAs" item, and
      ' because IndexOfKey returns -1 for a missing key, it lands at position 0 (the top of File)
      ' when that item is absent.
      If mnuFile.DropDownItems.ContainsKey("mnuFileIESeparator") = False Then
        intPos = mnuFile.DropDownItems.IndexOfKey("mnuFileSaveAs")
        Dim mnuseparator As New ToolStripSeparator()
        mnuseparator.Name = "mnuFileIESeparator"
        mnuFile.DropDownItems.Insert(intPos + 1, mnuseparator)
      End If
      ' The separator is looked up again because it may come from an earlier run. For example,
      ' with Save As at index 4, the separator sits at 5 and the plugin submenu is inserted at 6.
      intPos = mnuFile.DropDownItems.IndexOfKey("mnuFileIESeparator")
      mnuFile.DropDownItems.Insert(intPos + 1, mnuPlugIn)

      ' Runs after the File menu is complete and repeats the name and license tests, but needs no
      ' companion plugin, so the Tools entry can appear without the File group's extra items.
      If strApplicationName.ToUpper.Contains("BRARAREX") Then
        'CREATE IMPORT MENU FOR SP BRARAREX
        If unEdImportMain.unEdService.IsModuleLicenced(30) Then
          'Export a import tabulek z programu MikeUrban a Obvebex4 - ziskani hlavniho menu programu unEd
          Dim _item_name As String = "PlugIn_EXPORT_IMPORT_OBVEBEX_MU"
          ' The same variable now holds the Tools menu. A missing "mnuTools" item makes the next
          ' access throw, and the Catch logs it.
          mnuFile = CType(ms.Items("mnuTools"), ToolStripMenuItem)
          Dim _item_Obvebex As ToolStripMenuItem = Nothing
          ' An existing submenu with this key is reused and receives the child. Only a newly
          ' created one is inserted below.
          If mnuFile.DropDownItems.ContainsKey(_item_name) Then
            _item_Obvebex = CType(mnuFile.DropDownItems(_item_name), ToolStripMenuItem)
          Else
            _item_Obvebex = New ToolStripMenuItem()
            _item_Obvebex.Name = _item_name
            _item_Obvebex.Text = "MikeUrban synchronization"
          End If
          _item_Obvebex.DropDownItems.Add("MU => OBVEBEX4", Nothing, AddressOf Me.MenuItem_Click)
          ' The child Name is the submenu key plus a suffix, and it matches the literal Case label
          ' in MenuItem_Click rather than strBaseName.
          _item_Obvebex.DropDownItems(_item_Obvebex.DropDownItems.Count - 1).Name = _item_name & "_FromMUToObveBex"
          If mnuFile.DropDownItems.ContainsKey(_item_name) = False Then
            ' The new submenu goes right after "miDataSynchronizeAttributes", or at index 0 of
            ' Tools when that key is missing.
            intPos = mnuFile.DropDownItems.IndexOfKey("miDataSynchronizeAttributes")
            mnuFile.DropDownItems.Insert(intPos + 1, _item_Obvebex)
          End If
        End If
      End If

    Catch ex As Exception
      ' The tag names the method so the log shows where building stopped.
      unEdImportMain.GlobalWriteError("unEdImport:AddMenuItems", ex, "")
    End Try
  End Sub

  ''' <summary>
  ''' Handles the menu click event
  ''' </summary>
  Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      ' Clicks are ignored when the constructor never obtained a service.
      If unEdImportMain.unEdService IsNot Nothing Then

        ' nastaveni parametru aplikace
        unEdImportMain.LoadApplicationSettings()

        'Nastaveni formulare a nacteni nastaveni pluginu
        unEdImportMain.unEdService.CreateHistoryRecords = False

        ' zjisteni prikazu
        If sender.GetType Is GetType(ToolStripMenuItem) Then
          ' Dispatches on the clicked item's Name. The Int32 each routine returns is discarded
          ' here, and a Name that matches no Case does nothing.
          Select Case CType(sender, ToolStripMenuItem).Name
            Case strBaseName & "_ImportVectorFile" : ImportVectorFile()
            Case strBaseName & "_ImportTextFile" : ImportTextFile()
            Case strBaseName & "_ImportLandXML" : ImportLandXML()
            Case strBaseName & "_ImportGeodatabase" : ImportGeodatabase()
            Case strBaseName & "_ImportObvebex" : ImportObvebex()
            Case strBaseName & "_ImportMikeUrban" : ImportMikeUrban()
            Case strBaseName & "_ImportMikeUrbanSimpleXML" : ImportMikeUrbanSimpleXML()
            Case strBaseName & "_ImportSewerGemsSQLite" : ImportSewerGemsSQLite()
            Case strBaseName & "_ImportMOUSE" : ImportMOUSE()
            Case strBaseName & "_ImportSWMM" : ImportSWMM()
            Case strBaseName & "_ImportEPANET" : ImportEPANET()
            Case strBaseName & "_ImportHecRas" : ImportHecRas()
            Case strBaseName & "_ImportMIKE11" : ImportMike11()
            Case strBaseName & "_ImportMike1DResult" : ImportMike1DResult()
            Case strBaseName & "_ImportZALBETORSewerSurveyData" : ImportZALBETORSewerSurveyData()
            Case strBaseName & "_ImportZALBETORCanalSurveyData" : ImportZALBETORCanalSurveyData()
            Case "PlugIn_EXPORT_IMPORT_OBVEBEX_MU_FromMUToObveBex" : MessageBox.Show("Not implemented yet", "SORRY", MessageBoxButtons.OK, MessageBoxIcon.Information)
          End Select
        End If
      End If
    Catch ex As Exception
      ' The sender's text is logged as context for the failed click.
      unEdImportMain.GlobalWriteError("unEdImport:MenuItem_Click", ex, sender.ToString())
    Finally
      ' Guarded because this block also runs when the service was Nothing and the Try body did
      ' nothing.
      If unEdImportMain.unEdService IsNot Nothing Then
        ' navraceni redraw
        unEdImportMain.unEdService.CreateHistoryRecords = True
      End If
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber vykresoveho souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportVectorFile() As Int32
    Try

      ' Every file chosen in the dialog is imported in turn, in list order.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(0)

      If lstFilesNames.Count > 0 Then

        ' Each file gets its own question, status text and reader call. A failure in one file
        ' jumps to the Catch and skips the rest.
        For k As Int32 = 0 To lstFilesNames.Count - 1
          Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(k))
          ' The question decides the source type per file. Yes gives unEd and No keeps dstNone, so
          ' three selected files mean three separate prompts.
          Dim msg As String = unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_import_1") + vbCrLf + _
                              unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_import_2")
          Dim DataSrcType As sellaTia.TypeLib.enumDataSourceType = sellaTia.TypeLib.enumDataSourceType.dstNone
          If MessageBox.Show(msg, unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.unEdImportTXT.Text_file"), _
                             MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            DataSrcType = sellaTia.TypeLib.enumDataSourceType.unEd
          End If
          unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_file") + _
                                                 ": " + fiFileInfoKOM.Name)
          unEdImportMain.unEdService.StartProgress()
          unEdImportMain.unEdService.GlobalStopRedrawing = True
          ' Reader choice matches RunFunction: DxfFilesReading_UseGdal sends everything to the
          ' general reader, otherwise only DXF goes to its own reader. The coordinate-system flag
          ' is always True here.
          If unEdImportMain.DxfFilesReading_UseGdal Then
            unEdImportByGDAL.GeneralVectorDriverFileOpen(lstFilesNames(k), DataSrcType, True)
          Else
            Select Case fiFileInfoKOM.Extension.ToUpper
              Case ".DXF" : unEdImportDXF.OpenDXFFile(lstFilesNames(k), DataSrcType, True)
              Case Else : unEdImportByGDAL.GeneralVectorDriverFileOpen(lstFilesNames(k), DataSrcType, True)
            End Select
          End If
        Next

      End If
      ' These three calls run once after the loop, even when the dialog returned no files. Start
      ' progress is called once per file, but end progress only here.
      unEdImportMain.unEdService.GlobalStopRedrawing = False
      unEdImportMain.unEdService.EndProgress()
      unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))

      ' Returns 1 whenever no exception occurred, cancellation included. It returns 0 only after a
      ' logged exception.
      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportVectorFile", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber textoveho souboru
  ''' </summary>
  Private Function ImportTextFile() As Int32
    Try


      ' Only the first selected file is used, even if the dialog returned more.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(1)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_file") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()

        ' Only TXT, PRN and CSV extensions open the import dialog. Any other file still gets the
        ' completed status with nothing imported.
        Select Case fiFileInfoKOM.Extension.ToUpper

          Case ".TXT", ".PRN", ".CSV"
            ' The file path reaches the dialog through its FileName property. The dialog is modal
            ' to the host's main form and is disposed once it closes.
            Dim frmImportTXT_Dialog As New unEdImportTXT() With {.FileName = lstFilesNames(0)}
            frmImportTXT_Dialog.ShowDialog(unEdImportMain.unEdService.GetMainForm())
            frmImportTXT_Dialog.Dispose()

        End Select

        ' Unlike the other routines, this one never sets GlobalStopRedrawing, so progress is the
        ' only state it brackets.
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If


      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportTextFile", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber landxml souboru
  ''' </summary>
  Private Function ImportLandXML() As Int32
    Try

      ' Handles a single file. Only the first entry of the returned list is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(7)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_file") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' Only the XML extension reaches the reader. Other extensions pass through the same
          ' status and progress steps without importing.
          Case ".XML" : unEdImportLandXML.LoadLandXmlFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        ' Redraw is called after the flag is cleared, not while it is still set.
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportLandXML", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber souboru geodatabaze
  ''' </summary>
  Private Function ImportGeodatabase() As Int32
    Try


      ' Only the first selected file is used.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(6)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_geodatabase") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True

        Select Case fiFileInfoKOM.Extension.ToUpper
          ' Only MDB files are opened, through OpenPersonalGeodatabaseFile, which picks the reader
          ' from the tables the database contains.
          Case ".MDB" : OpenPersonalGeodatabaseFile(lstFilesNames(0))
        End Select

        ' No Redraw call follows on this path, unlike most other routines.
        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))

      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportGeodatabase", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber obvebex souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportObvebex() As Int32
    Try

      ' Both reader kinds below come from this one dialog, so the extension alone selects between
      ' them.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(3)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_project") + _
                                               ": " + fiFileInfoKOM.Name)

        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' The extension picks the reader: .HDB goes to the Obvebex3 reader and .MDB to the Obvebex4
          ' reader.
          Case ".HDB" : unEdImportObvebex3.OpenObvebex3File(lstFilesNames(0))
          Case ".MDB" : unEdImportObvebex4.OpenObvebex4File_General(lstFilesNames(0))
        End Select

        ' Other extensions skip both readers but still clear the flag, redraw and report
        ' completion.
        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportObvebex", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber mupu souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportMikeUrban() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(2)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_project") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          Case ".MDB"
            ' AdjustSubTypeOfPumpsAndWeirs runs only after this reader returns and only for MDB
            ' input.
            unEdImportMUP.OpenMUPFile(lstFilesNames(0))
            unEdImportMain.AdjustSubTypeOfPumpsAndWeirs()
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportMikeUrban", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber MikeUrban Simple XML souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportMikeUrbanSimpleXML() As Int32
    Try

      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(10)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_project") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          Case ".XML" : unEdImportMikeUrbanSimpleXML.OpenMikeUrbanSimpleXMLFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportMikeUrbanSimpleXML", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber HGF souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportMOUSE() As Int32
    Try

      ' Two extensions are accepted here, handled by different readers of the same module.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(4)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_MOUSE_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' UND input is followed by the same pump and weir adjustment as the MDB project import.
          ' HGF input below skips it.
          Case ".UND" : unEdImportMOUSE.OpenUNDFile(lstFilesNames(0)) : unEdImportMain.AdjustSubTypeOfPumpsAndWeirs()
          Case ".HGF" : unEdImportMOUSE.OpenHGFFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportMOUSE", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber SWMM souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportSWMM() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(8)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_SWMM_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' The extension is shared with ImportEPANET. The menu item, not the file, decides which
          ' INP reader runs.
          Case ".INP" : unEdImportSWMM.OpenINPFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportSWMM", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber EPANET souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportEPANET() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(9)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_EPANET_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' Same INP extension as ImportSWMM but a different reader, chosen by the menu item that
          ' was clicked.
          Case ".INP" : unEdImportEPANET.OpenINPFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportEPANET", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber HEC-RAS souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportHecRas() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(5)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_HEC_RAS_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' The base name drops the last four characters, which works because ".PRJ" is four
          ' characters long. For example, "river.prj" gives "river", passed with the file's
          ' folder.
          Case ".PRJ" : unEdImportHecRas.OpenHecRasPrjFile(lstFilesNames(0), _
                                                  fiFileInfoKOM.DirectoryName, _
                                                  fiFileInfoKOM.Name.Substring(0, fiFileInfoKOM.Name.Length - 4))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportHecRas", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber MIKE11 souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportMike11() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(11)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_MIKE11_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' Only SIM11 files reach the reader. Other extensions just run the status and progress
          ' steps.
          Case ".SIM11" : unEdImportMIKE11.OpenSIM11File(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportMike11", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro specifikaci vstupnich zdroju se zameren park stoky Saigon, ZALBETOR
  ''' </summary>
  Private Function ImportZALBETORSewerSurveyData() As Int32
    Try
      ' The dialog gathers all sources. This routine only reads its controls after it closes.
      Dim _frmImportSewerStructureSurveyZALBETOR As New unEdImportZALBETORSewer()
      ' Work happens only when the dialog returns OK. Any other result goes straight to Close and
      ' Dispose and returns 1.
      If _frmImportSewerStructureSurveyZALBETOR.ShowDialog(unEdImportMain.unEdService.GetMainForm) = DialogResult.OK Then
        ' The selected tab picks single-source or multi-file mode. If neither tab is selected,
        ' nothing is imported.
        If _frmImportSewerStructureSurveyZALBETOR.tcTab.SelectedTab Is _frmImportSewerStructureSurveyZALBETOR.tpSingle Then
          Dim strTextFilesFolder As String = String.Empty
          Dim strExcelFileXLS As String = String.Empty
          Dim strDxfFile As String = String.Empty
          ' The same text box holds a file path for both spreadsheet options and a folder path for
          ' the text-files option. The radio buttons decide which variable gets it, and with none
          ' checked both stay empty.
          If _frmImportSewerStructureSurveyZALBETOR.rbnExcelFileExcel.Checked OrElse _frmImportSewerStructureSurveyZALBETOR.rbnExcelFileOdbc.Checked Then
            strExcelFileXLS = _frmImportSewerStructureSurveyZALBETOR.txtExcelFile.Text
          ElseIf _frmImportSewerStructureSurveyZALBETOR.rbnTextFiles.Checked Then
            strTextFilesFolder = _frmImportSewerStructureSurveyZALBETOR.txtExcelFile.Text
          End If

          ' The DXF path is read regardless of the radio buttons and is handled separately below.
          strDxfFile = _frmImportSewerStructureSurveyZALBETOR.txtDxfFile.Text
          ' The survey import runs only if a file or folder was given. An empty text box skips to
          ' the DXF step.
          If strTextFilesFolder.Length > 0 OrElse strExcelFileXLS.Length > 0 Then
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_ZALBETOR_survey_data"))
            unEdImportMain.unEdService.StartProgress()
            unEdImportMain.unEdService.GlobalStopRedrawing = True
            Dim _boolImportOK As Boolean = False
            ' Precedence is folder, then the OLEDB reader when its radio button is checked, then
            ' the direct spreadsheet reader. Only one of them runs.
            If strTextFilesFolder.Length > 0 Then
              _boolImportOK = unEdImportStructZALBETOR.OpenZALBETORSewerSurveyTextFiles(strTextFilesFolder)
            ElseIf strExcelFileXLS.Length > 0 AndAlso _frmImportSewerStructureSurveyZALBETOR.rbnExcelFileOdbc.Checked Then
              _boolImportOK = unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile_OLEDB(strExcelFileXLS)
            ElseIf strExcelFileXLS.Length > 0 Then
              _boolImportOK = unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile(strExcelFileXLS)
            End If
            unEdImportMain.unEdService.GlobalStopRedrawing = False
            unEdImportMain.unEdService.Redraw()
            unEdImportMain.unEdService.EndProgress()
            ' The status reflects the Boolean result of the single reader call.
            If _boolImportOK Then
              unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_successful"))
            Else
              unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_import"))
            End If
          End If

          ' The DXF file is imported whether or not the survey step ran. It always uses the
          ' dedicated DXF reader with dstNone and the coordinate flag True, ignoring
          ' DxfFilesReading_UseGdal, and is followed by no Redraw.
          If strDxfFile.Length > 0 Then
            Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strDxfFile)
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_file") + fiFileInfoKOM.Name)
            unEdImportMain.unEdService.StartProgress()
            unEdImportMain.unEdService.GlobalStopRedrawing = True
            unEdImportDXF.OpenDXFFile(strDxfFile, sellaTia.TypeLib.enumDataSourceType.dstNone, True)
            unEdImportMain.unEdService.GlobalStopRedrawing = False
            unEdImportMain.unEdService.EndProgress()
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
          End If

        ElseIf _frmImportSewerStructureSurveyZALBETOR.tcTab.SelectedTab Is _frmImportSewerStructureSurveyZALBETOR.tpMultiple AndAlso _
            _frmImportSewerStructureSurveyZALBETOR.ListOfExcelFiles.Count > 0 Then
          ' Multi-file mode runs only when the dialog's list holds at least one file.
          unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_ZALBETOR_survey_data"))
          unEdImportMain.unEdService.StartProgress()
          unEdImportMain.unEdService.GlobalStopRedrawing = True
          ' The overall result starts True, becomes False at the first failing file and never
          ' recovers. Every file is still processed. For example, results True, False, True end in
          ' the error status.
          Dim _boolImportOK As Boolean = True
          Dim _tempImportOK As Boolean = False
          For j As Int32 = 0 To _frmImportSewerStructureSurveyZALBETOR.ListOfExcelFiles.Count - 1
            ' The radio button is checked inside the loop, but it cannot change during the loop,
            ' so all files use the same reader.
            If _frmImportSewerStructureSurveyZALBETOR.rbnMultipleExcelFileOdbc.Checked Then
              _tempImportOK = unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile_OLEDB(_frmImportSewerStructureSurveyZALBETOR.ListOfExcelFiles(j))
            Else
              _tempImportOK = unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile(_frmImportSewerStructureSurveyZALBETOR.ListOfExcelFiles(j))
            End If
            If _boolImportOK AndAlso Not _tempImportOK Then
              _boolImportOK = False
            End If
          Next
          unEdImportMain.unEdService.GlobalStopRedrawing = False
          unEdImportMain.unEdService.Redraw()
          unEdImportMain.unEdService.EndProgress()
          If _boolImportOK Then
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_successful"))
          Else
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_import"))
          End If
        End If
      End If

      ' The dialog is closed and disposed on every path that reaches this point, including a
      ' cancelled dialog.
      _frmImportSewerStructureSurveyZALBETOR.Close()
      _frmImportSewerStructureSurveyZALBETOR.Dispose()

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportZALBETORSewerSurveyData", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro specifikaci vstupnich zdroju se zameren park kanalu, ZALBETOR
  ''' </summary>
  Private Function ImportZALBETORCanalSurveyData() As Int32
    ' Unlike the other routines, the result here reflects the reader's outcome, not just the
    ' absence of an exception.
    Dim intReturn As Int32 = 0
    Try
      Dim _filesLocation As String = unEdImportMain.ShowFolderBrowserDialog(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.show_folder_cross_section_files"))
      ' An empty string means no folder was chosen. The routine then returns 0 with no status
      ' change.
      If _filesLocation.Length > 0 Then
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_ZALBETOR_survey_data"))
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        ' Convert.ToInt32 turns the reader's Boolean into 1 for True and 0 for False. That value
        ' becomes the return value and the test below.
        intReturn = Convert.ToInt32(unEdImportStructZALBETOR.OpenZALBETORCrossSectionSurveyTextFiles(_filesLocation))
        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        If Convert.ToBoolean(intReturn) Then
          unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_successful"))
        Else
          unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_errors_during_import"))
        End If
      End If

    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportZALBETORCanalSurveyData", ex, "")
      ' An exception also yields 0, matching a cancelled or failed import.
      intReturn = 0
    End Try

    Return intReturn
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber SewerGEMS SQLITE souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportSewerGemsSQLite() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(13)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_SewerGEMS_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' Only the SQLITE extension reaches the reader.
          Case ".SQLITE" : unEdImportSewerGEMS.OpenSewerGemsSQLiteDatabase(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportSewerGemsSQLite", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Vyvolani dialogoveho okna pro vyber Mike1D result souboru a jeho manipulaci
  ''' </summary>
  Private Function ImportMike1DResult() As Int32
    Try

      ' Only the first file chosen is read.
      Dim lstFilesNames As List(Of String) = unEdImportMain.ShowOpenFileDialogue(15)

      If lstFilesNames.Count > 0 Then

        Dim fiFileInfoKOM As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(lstFilesNames(0))
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_Mike1D_data") + _
                                               ": " + fiFileInfoKOM.Name)
        unEdImportMain.unEdService.StartProgress()
        unEdImportMain.unEdService.GlobalStopRedrawing = True
        Select Case fiFileInfoKOM.Extension.ToUpper
          ' All four listed extensions go to the same result reader. Any other extension imports
          ' nothing but still reports completion.
          Case ".PRF", ".RES1D", ".M1DTOPO", ".BIN" : unEdImportMike1D.OpenMike1DResultFile(lstFilesNames(0))
        End Select

        unEdImportMain.unEdService.GlobalStopRedrawing = False
        unEdImportMain.unEdService.Redraw()
        unEdImportMain.unEdService.EndProgress()
        unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_import_completed"))
      End If

      Return 1
    Catch ex As Exception
      unEdImportMain.GlobalWriteError("unEdImport:ImportMike1DResult", ex, "")
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Otevre osobni geodatabazi (Geomedia, ArcGIS nebo MONET) a importuje jeji data
  ''' </summary>
  Private Sub OpenPersonalGeodatabaseFile(ByVal pszFilename As String)
    ' Declared outside the Try so the Finally block can close it whatever happens inside.
    Dim oleDBConn As OleDbConnection = Nothing
    ' The connection is obtained through a helper in the Obvebex4 reader. A Nothing result imports
    ' nothing and reports no error here.
    Try
      'zjisteni connection stringu
      oleDBConn = unEdImportObvebex4.GetOleDBConnection(pszFilename)

      ' projedeme tabulky v connection stringu
      If oleDBConn IsNot Nothing Then

        ' The reader is chosen from the names of the user tables. The GFeatures test comes first,
        ' so a database with both kinds of tables goes to that reader.
        Dim lstOfTables As List(Of String) = unEdImportMain.GetListOfUserTables(oleDBConn)

        If lstOfTables.Contains("GFeatures") Then

          ' Nothing is passed as the extra parameters, in contrast to the prompted path below,
          ' which passes the user's split command.
          unEdImportGeomedia.OpenGeomediaPersonalGeodatabase(oleDBConn, Nothing)

        ElseIf lstOfTables.Contains("GDB_FeatureClasses") OrElse lstOfTables.Contains("GDB_Items") Then

          ' Either of the two table names is enough to choose this reader.
          unEdImportArcGIS.OpenArcGISPersonalGeodatabase(oleDBConn)

        Else
          ' Runs only when neither table signature is found. InputBox returns an empty string when
          ' cancelled, and that imports nothing.
          Dim user_command As String = InputBox(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_monet_1"), _
                                                  unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_monet_2"), _
                                                  unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.prompt_monet_3"))
          If user_command IsNot Nothing AndAlso user_command.Length > 0 Then
            ' Splits on single spaces, so two spaces in a row create an empty token and change the
            ' count.
            Dim _parts As String() = user_command.Split(" "c)
            ' Needs exactly three tokens, with the first equal to "MONET" under a case-sensitive
            ' ordinal comparison. For example, "MONET a b" is passed on as three parts, while
            ' "monet a b" or "MONET a" is silently ignored.
            If _parts.Length = 3 AndAlso String.Equals(_parts(0), "MONET") Then
              unEdImportGeomedia.OpenGeomediaPersonalGeodatabase(oleDBConn, _parts)
            End If
          End If

        End If

      End If

    Catch ex As Exception
      ' Errors are logged and swallowed. The caller, ImportGeodatabase, still reports completion.
      unEdImportMain.GlobalWriteError("unEdImport:OpenPersonalGeodatabaseFile", ex, "")
    Finally
      If oleDBConn IsNot Nothing Then
        ' The connection is closed and disposed in every case, including after a reader threw.
        oleDBConn.Close()
        oleDBConn.Dispose()
      End If
    End Try
  End Sub

End Class
