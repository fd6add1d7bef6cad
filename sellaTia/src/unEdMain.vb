' Drives the application's start and shutdown, and provides shared helpers for colours, numbers,
' SQL-ready names, grids, printers and error logging. InitialisationProcedure runs a fixed chain.
' The settings XML in the executable folder fixes the product name, and that name builds the
' per-user folders. The error log is then opened in the documents folder, followed by bitmaps,
' style, user settings, language, project reset, the key check, plugins and coordinate setup.
' TerminationProcedure saves user settings back to unEdApp.xml and closes the log, deleting it if
' it stayed nearly empty. Most routines catch their own exceptions and pass them to
' GlobalWriteError, which feeds both the docked error log form and the file held by this module's
' private writer.
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Text
Imports System.IO
Module unEdMain
#Region "declaration of variables"
    ''' <summary>
    ''' Full path of this session's log file, kept so DestroyErrorLogStreamWriter can check its size
    ''' and delete it afterwards.
    ''' </summary>
    Private error_log_file As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until CreateErrorLogStreamWriter runs, and is reset to Nothing by
    ''' DestroyErrorLogStreamWriter. GlobalWriteError writes to the file only while this is set, so
    ''' errors caught in LoadUnEdSettings or SpecialFoldersCheck, which run earlier, do not reach
    ''' the file.
    ''' </summary>
    Private error_log_stream_writer As System.IO.StreamWriter = Nothing
#End Region

#Region "initialisation and termination procedures"
    ''' <summary>
    ''' Start-up sequence whose order carries dependencies. The product name must exist before
    ''' folders are built, the documents folder must exist before the log is opened, and objStyle
    ''' must exist before LoadApplicationSettings reads pens and brushes. The procedure has no
    ''' handler of its own, so an exception thrown directly here goes to the caller.
    ''' </summary>
    Public Sub InitialisationProcedure()
        'prepare list of plugins (names of plugins with physical paths if needed)
        'load hidden menu
        Dim ListOfPluginNames As New List(Of String) 'list of plugin "names" includes name of plug-in itself and possibly path to it
        ' Must run first: ApplicationInfo.ProductName set here names the per-user folders in
        ' SpecialFoldersCheck and decides every product-name branch below. It also fills
        ' ListOfPluginNames, which is passed ByRef and loaded further down.
        LoadUnEdSettings(ListOfPluginNames)
        'check attributes of special folders
        SpecialFoldersCheck()
        'setup of error log
        CreateErrorLogStreamWriter()
        'load bitmap
        hBmpPublic = CType(Bitmap.FromFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "src1616.bmp")), Bitmap)
        ' Fills dBmpPublic with named x/y positions read from src1616.xml. That file sits next to
        ' the bitmap just loaded from the executable folder.
        LoadMemoryBitmapMap()
        'load style
        objStyle = New Style.Style
        'load application settings
        LoadApplicationSettings()
        'load language
        LoadLanguageFile()
        'load color schemas
        LoadListOfColorSchemas()
        'set project objects
        NullProjectObjects()
        ' The first command-line argument, trimmed, becomes the input of the key check; with no
        ' arguments the check receives an empty string.
        Dim command_line_arg As String = String.Empty
        If My.Application.CommandLineArgs.Count > 0 Then
            command_line_arg = My.Application.CommandLineArgs(0).Trim
        End If
        ' For one product-name match, the argument is replaced by a fixed text decoded from Base64
        ' with the system default code page, whatever was typed on the command line.
        If ApplicationInfo.ProductName.Contains("TV09 ZALBETOR") Then
            Dim DecodedBytes As Byte() = System.Convert.FromBase64String("emRlbmRh")
            command_line_arg = System.Text.Encoding.Default.GetString(DecodedBytes)
        End If
        ' The key check runs before plugins are loaded and receives the argument prepared above.
        Check_HASP_HDP_KEY_by_HDP_KMSC(command_line_arg)
        'load plugins
        If ListOfPluginNames.Count > 0 Then
            ' Loads plugins in the order they appear in unEdSettings.xml. LoadPlugin catches and
            ' logs its own failures, so one broken entry does not stop the later ones.
            For i = 0 To ListOfPluginNames.Count - 1
                LoadPlugin(ListOfPluginNames(i))
            Next i
        End If
        ' Reads the second command-line argument, trimmed, into the same variable, replacing the
        ' value used for the key check.
        If My.Application.CommandLineArgs.Count > 1 Then
            command_line_arg = My.Application.CommandLineArgs(1).Trim
        End If
        ' The outcome of StartUsingGdal is kept in bGDALUsable so other code can test whether
        ' raster and vector support started.
        bGDALUsable = StartUsingGdal()
        '30. 10. 2014 Otevřít projekt který byl použit při posledním otevření unEd - vyřešeno v unEdAction.OpenProject
        LoadListOfEPSG()

        ' Runs after LoadListOfEPSG so the code list is available. It prepares the transformation
        ' between code 4326 and the preset code in osrPresetEpsgCode.
        SetCoordinateTransformation(4326, osrPresetEpsgCode)
    End Sub
    ''' <summary>
    ''' Shutdown in a fixed order: the log writer is closed last, so errors caught while saving
    ''' settings or during the key logout are still written to the file.
    ''' </summary>
    Public Sub TerminationProcedure()
        hBmpPublic.Dispose()
        SaveApplicationSettings()
        LogoutNetHaspFromNetwork_by_HDP_KMSC()
        DestroyErrorLogStreamWriter()
    End Sub
#End Region

#Region "public functions or subs"
    ''' <summary>
    ''' Empties every project collection and the history, resets ProjectInfo to defaults, and closes
    ''' the plan, layout and table-edit windows. InitialisationProcedure also calls it, so it must
    ''' work before any project exists.
    ''' </summary>
    Public Sub NullProjectObjects()
        objTables.Clear()
        objDataSets.Clear()
        objDataRelations.Clear()
        objLabelDefinition.Clear()
        objThematicMaps.Clear()
        objRasters.Clear()
        objConRules.Clear()
        objGrids.Clear()
        objPlans.Clear()
        objReportLayouts.Clear()
        objTablesToDelete.Clear()
        'nulování parametrů verze a modelu projektu
        unEdHistory.Clear()
        ' A fresh project is stamped with the running product name and the default model type.
        ProjectInfo.Application = ApplicationInfo.ProductName
        ProjectInfo.Model = enumModelType.mike1d
        ' The default version comes from last_update_project_info_version. One product-name branch
        ' below replaces it with a fixed number, and products matched by the outer test keep the
        ' default.
        ProjectInfo.Version = last_update_project_info_version 'bude doplněno po upgradu při save As nebo po načtení vlastností projektu (při otevření projektu)
        If Not ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
            If ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                ProjectInfo.Version = 20111120
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
            End If
        End If
        'zavřít všechna okna formulářů, které patří k projektu (tedy zavřít nemodální formuláře "c.Close, kromě MDI formu!
        Dim c As Form
        ' Forms are gathered first and closed in a second loop. Closing removes a form from
        ' Application.OpenForms, which would invalidate the For Each enumeration if done inside
        ' it.
        Dim ListOfCloseForms As New List(Of Form)
        ' Type comparison uses exact types, so a form class derived from one of the three listed
        ' types is not closed here.
        For Each c In Application.OpenForms
            '20. 10. 2014 při otevření hlavního formu se předpokládá, že jiné open forms nebudou
            If c.GetType Is GetType(unEdFrmPlan) _
                OrElse c.GetType Is GetType(unEdFrmLayout) _
                OrElse c.GetType Is GetType(unEdFrmTableEdit) Then
                ListOfCloseForms.Add(c)
            End If
        Next
        For i = 0 To ListOfCloseForms.Count - 1
            ListOfCloseForms.Item(i).Close()
        Next
    End Sub
    ''' <summary>
    ''' Closes every open form except the one whose Name property equals "unEdMDIForm". The match is
    ''' on the name string, not the type, and it uses the same two-pass collect-then-close pattern
    ''' as NullProjectObjects.
    ''' </summary>
    Public Sub CloseAllForms()
        'procedura zavře všechna okna (tedy takzvaně Modal okna)
        Dim c As Form
        Dim ListOfCloseForms As New List(Of Form)
        For Each c In Application.OpenForms
            '20. 10. 2014 při otevření hlavního formu se předpokládá, že jiné open forms nebudou
            If Not String.Equals(c.Name, "unEdMDIForm") Then
                ListOfCloseForms.Add(c)
            End If
        Next
        For i = 0 To ListOfCloseForms.Count - 1
            ListOfCloseForms.Item(i).Close()
        Next
    End Sub
    ''' <summary>
    ''' Reads src1616.xml, whose root must be "bmp", and adds one entry per child element to
    ''' dBmpPublic. The key is the element name and the value is a Point built from its x and y
    ''' attributes. A missing file adds nothing and shows no message.
    ''' </summary>
    Private Sub LoadMemoryBitmapMap()
        Try
            Dim strFilePathName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "src1616.xml")
            If My.Computer.FileSystem.FileExists(strFilePathName) Then
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.Load(strFilePathName)
                Dim xmlDocElement As System.Xml.XmlNode = xmlDoc.DocumentElement
                ' A wrong root element shows a localized error naming the file and stops before
                ' any entry is added.
                If Not String.Equals(xmlDocElement.Name, "bmp") Then
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.no_bitmap_map_in_file"), strFilePathName & vbCrLf), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim strX As String = ""
                Dim strY As String = ""
                Dim objElementPoint As New Point
                For lElement = 0 To xmlDocElement.ChildNodes.Count - 1
                    ' XML comment nodes are skipped; every other child contributes its element
                    ' name as the key.
                    If Not String.Equals(xmlDocElement.ChildNodes.Item(lElement).Name, "#comment") Then
                        strX = GetElementAttributeValue(xmlDocElement.ChildNodes.Item(lElement), "x")
                        strY = GetElementAttributeValue(xmlDocElement.ChildNodes.Item(lElement), "y")
                        ' A non-numeric or empty coordinate makes CInt throw, which jumps to the
                        ' handler. Entries added before that point stay in dBmpPublic and the
                        ' remaining ones are skipped.
                        objElementPoint.X = CInt(strX)
                        objElementPoint.Y = CInt(strY)
                        dBmpPublic.Add(xmlDocElement.ChildNodes.Item(lElement).Name, objElementPoint)
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdMain:LoadMemoryBitmapMap", ex)
        End Try
    End Sub
#End Region

#Region "private functions or subs"
    Private Sub LoadUnEdSettings(ByRef ListOfPluginNames As List(Of String))
        Try
            ' Assembly values act as defaults; the XML replaces a field only when its value
            ' attribute is non-empty.
            ApplicationInfo.ProductName = My.Application.Info.ProductName
            ApplicationInfo.Description = My.Application.Info.Description
            ApplicationInfo.Copyright = My.Application.Info.Copyright
            ' The version text is built here once; see GetVersionString for how build and revision
            ' become a date.
            ApplicationInfo.Version = GetVersionString()
            ' A new empty list is created even when the settings file is missing, so later code
            ' can use HiddenMenuList without a null check.
            HiddenMenuList = New List(Of String)
            Dim strFilePathName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "unEdSettings.xml")
            If My.Computer.FileSystem.FileExists(strFilePathName) Then
                Dim DecodedBytes As Byte() = New Byte(-1) {}
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.Load(strFilePathName)
                Dim xmlDocElement As System.Xml.XmlNode = xmlDoc.DocumentElement
                For lElement = 0 To xmlDocElement.ChildNodes.Count - 1
                    ' Dispatch is on the element name. Unknown children fall through to Case Else
                    ' and are ignored.
                    Select Case xmlDocElement.ChildNodes.Item(lElement).Name
                        Case "ApplicationInfo"
                            Dim strXMLValue As String
                            Dim xmlChildNode As System.Xml.XmlNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("ProductName")
                            If Not xmlChildNode Is Nothing Then
                                ' If the element lacks a value attribute, Attributes("value")
                                ' returns Nothing and .Value throws. The handler then aborts the
                                ' rest of the file, and fields not yet read keep their assembly
                                ' defaults.
                                strXMLValue = xmlChildNode.Attributes("value").Value
                                If strXMLValue.Length > 0 Then
                                    ' Each encoded field is Base64-decoded and turned into text
                                    ' with Encoding.Default, the system code page, so the file
                                    ' must have been encoded with the same page.
                                    DecodedBytes = System.Convert.FromBase64String(strXMLValue)
                                    ApplicationInfo.ProductName = System.Text.Encoding.Default.GetString(DecodedBytes)
                                End If
                            End If
                            xmlChildNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("Description")
                            If Not xmlChildNode Is Nothing Then
                                strXMLValue = xmlChildNode.Attributes("value").Value
                                If strXMLValue.Length > 0 Then
                                    DecodedBytes = System.Convert.FromBase64String(strXMLValue)
                                    ApplicationInfo.Description = System.Text.Encoding.Default.GetString(DecodedBytes)
                                End If
                            End If
                            xmlChildNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("Copyright")
                            If Not xmlChildNode Is Nothing Then
                                strXMLValue = xmlChildNode.Attributes("value").Value
                                If strXMLValue.Length > 0 Then
                                    DecodedBytes = System.Convert.FromBase64String(strXMLValue)
                                    ApplicationInfo.Copyright = System.Text.Encoding.Default.GetString(DecodedBytes)
                                End If
                            End If

                        Case "PlugIns"
                            ' Plugin entries are taken as plain file names, not Base64. Empty
                            ' values are skipped, and several PlugIns elements add to the same
                            ' list.
                            Dim colItems As System.Xml.XmlNodeList = xmlDocElement.ChildNodes.Item(lElement).SelectNodes("item")
                            If colItems.Count > 0 Then
                                Dim strValue As String
                                For loop_counter = 0 To colItems.Count - 1
                                    strValue = colItems.Item(loop_counter).Attributes("value").Value
                                    If strValue.Length > 0 Then
                                        ListOfPluginNames.Add(strValue)
                                    End If
                                Next loop_counter
                            End If

                        Case "Menu"
                            ' Each Menu element clears the list first, so when the file holds
                            ' several Menu elements only the items of the last one remain.
                            HiddenMenuList.Clear()
                            Dim colItems As System.Xml.XmlNodeList = xmlDocElement.ChildNodes.Item(lElement).SelectNodes("item")
                            If colItems.Count > 0 Then
                                Dim strValue As String
                                For loop_counter = 0 To colItems.Count - 1
                                    strValue = colItems.Item(loop_counter).Attributes("value").Value
                                    If strValue.Length > 0 Then
                                        DecodedBytes = System.Convert.FromBase64String(strValue)
                                        strValue = System.Text.Encoding.Default.GetString(DecodedBytes)
                                        HiddenMenuList.Add(strValue)
                                    End If
                                Next loop_counter
                            End If
                        Case Else
                    End Select
                Next
            End If
            ' If the product name is still empty after the file, the assembly name without
            ' extension is used, so folder building never combines an empty name.
            If ApplicationInfo.ProductName.Length < 1 Then ApplicationInfo.ProductName = IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)

        Catch ex As Exception
            GlobalWriteError("unEdMain:LoadUnEdSettings", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Treats the build number as a year and the revision as a day of that year. For example,
    ''' version 1.2 with Revision 32 starts at January 1, adds 31 days and formats as "1.2,
    ''' 01.02.&lt;build&gt;".
    ''' </summary>
    Private Function GetVersionString() As String
        Dim c As Date = New Date(My.Application.Info.Version.Build, 1, 1)
        c = c.AddDays(My.Application.Info.Version.Revision - 1)
        Return String.Format("{0}.{1}, {2:dd.MM.yyyy}", My.Application.Info.Version.Major.ToString(), My.Application.Info.Version.Minor.ToString(), c)
    End Function
    ''' <summary>
    ''' Appends the product name to both special-folder globals, creates those folders, and
    ''' refreshes them from folders shipped next to the executable. A file is copied when it is
    ''' missing in the target or strictly newer in the source.
    ''' </summary>
    Private Sub SpecialFoldersCheck()
        Try
            'pro spešl folders jsou vytvořeny proměnné SpecialFolder*, které určují patřičný dyrektorij. SpecialFolderApplicationData zahrnuje i Application.ProductName
            SpecialFolderApplicationData = My.Computer.FileSystem.CombinePath(SpecialFolderApplicationData, ApplicationInfo.ProductName)
            If Not My.Computer.FileSystem.DirectoryExists(SpecialFolderApplicationData) Then
                My.Computer.FileSystem.CreateDirectory(SpecialFolderApplicationData)
            End If
            'do SpecialFolderApplicationData musí být přenesen soubor unEdApp.xml a také všechny *.xml z adresáře AppData
            Dim strAppDataFolder As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "AppData")
            strAppDataFolder = My.Computer.FileSystem.CombinePath(strAppDataFolder, ApplicationInfo.ProductName)
            ' The source is AppData\<product> under the executable folder; only files directly in
            ' it are considered.
            If My.Computer.FileSystem.DirectoryExists(strAppDataFolder) Then
                Dim r_files As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(strAppDataFolder)
                Dim objFileInfoSource As IO.FileInfo = Nothing
                Dim objFileInfoTarget As IO.FileInfo = Nothing
                Dim strFilePathNameTarget As String = String.Empty
                Dim boolCopy As Boolean = False
                For Each strFilePathNameSource In r_files
                    boolCopy = False
                    objFileInfoSource = My.Computer.FileSystem.GetFileInfo(strFilePathNameSource)
                    strFilePathNameTarget = My.Computer.FileSystem.CombinePath(SpecialFolderApplicationData, objFileInfoSource.Name)
                    If Not My.Computer.FileSystem.FileExists(strFilePathNameTarget) Then
                        boolCopy = True
                    Else
                        ' An existing unEdApp.xml is never replaced, so the user's saved settings
                        ' survive updates. It is copied only when the user folder has none yet.
                        If Not String.Equals(objFileInfoSource.Name.ToLower, "unedapp.xml") Then
                            objFileInfoTarget = My.Computer.FileSystem.GetFileInfo(strFilePathNameTarget)
                            ' Compares UTC write times as OLE automation dates, so equal
                            ' timestamps do not trigger a copy.
                            If objFileInfoSource.LastWriteTimeUtc.ToOADate > objFileInfoTarget.LastWriteTimeUtc.ToOADate Then
                                boolCopy = True
                            End If
                        End If
                    End If
                    If boolCopy Then
                        ' Overwrite is True because an older target file may already exist.
                        My.Computer.FileSystem.CopyFile(strFilePathNameSource, strFilePathNameTarget, True)
                    End If
                Next
            Else
                ' Shown only when the packaged AppData folder is absent; nothing is copied in that
                ' case.
                MessageBox.Show(String.Format(UpdateLanguageOfItem("message.directory_doesnot_exist"), vbCrLf & SpecialFolderApplicationData & vbCrLf), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            'do SpecialFolderMyDocuments potrebuju dostat všecky adresáře "Report","UpdateTable", "UpdateStructure", "Example", "RationalMethod" atd, ale také "Data"
            SpecialFolderMyDocuments = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, ApplicationInfo.ProductName)
            If Not My.Computer.FileSystem.DirectoryExists(SpecialFolderMyDocuments) Then
                My.Computer.FileSystem.CreateDirectory(SpecialFolderMyDocuments)
            End If
            Dim list_dirs_to_copy As String() = Nothing
            ' The list of folders to mirror depends on the product name. With no match the list
            ' stays Nothing and the block below is skipped.
            If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                list_dirs_to_copy = {"Report", "UpdateTable", "UpdateStructure", "Example", "RationalMethod", "LongProf", "data"}
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                list_dirs_to_copy = {"UpdateTable"}
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
                list_dirs_to_copy = {"UpdateTable"}
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                list_dirs_to_copy = {"UpdateTable"}
            End If
            If Not list_dirs_to_copy Is Nothing AndAlso list_dirs_to_copy.Length > 0 Then
                Dim strDirSource As String = String.Empty
                Dim strDirTarget As String = String.Empty
                Dim strFilePathTarget As String = String.Empty
                Dim objFileInfoSource As IO.FileInfo = Nothing
                Dim objFilePathInfoTarget As IO.FileInfo = Nothing
                Dim r_files As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
                Dim boolCopy As Boolean = False
                For i = 0 To list_dirs_to_copy.Length - 1
                    ' Sources are resolved against the executable folder; a listed folder that
                    ' does not exist there is skipped without a message.
                    strDirSource = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, list_dirs_to_copy(i))
                    strDirTarget = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, list_dirs_to_copy(i))
                    If Not My.Computer.FileSystem.DirectoryExists(strDirSource) Then
                        'directory does not exists
                    Else
                        If Not My.Computer.FileSystem.DirectoryExists(strDirTarget) Then My.Computer.FileSystem.CreateDirectory(strDirTarget)
                        ' GetFiles without a search option returns top-level files only, so
                        ' subfolders of these directories are not mirrored.
                        r_files = My.Computer.FileSystem.GetFiles(strDirSource)
                        For Each strFilePathNameSource In r_files
                            boolCopy = False
                            objFileInfoSource = My.Computer.FileSystem.GetFileInfo(strFilePathNameSource)
                            strFilePathTarget = My.Computer.FileSystem.CombinePath(strDirTarget, objFileInfoSource.Name)
                            If Not My.Computer.FileSystem.FileExists(strFilePathTarget) Then
                                boolCopy = True
                            Else
                                objFilePathInfoTarget = My.Computer.FileSystem.GetFileInfo(strFilePathTarget)
                                ' Unlike the AppData pass, no file name is exempt here: any
                                ' strictly newer source overwrites the user's copy.
                                If objFileInfoSource.LastWriteTimeUtc.ToOADate > objFilePathInfoTarget.LastWriteTimeUtc.ToOADate Then
                                    boolCopy = True
                                End If
                            End If
                            If boolCopy Then
                                My.Computer.FileSystem.CopyFile(strFilePathNameSource, strFilePathTarget, True)
                            End If
                        Next strFilePathNameSource
                    End If
                Next i
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMain:SpecialFoldersCheck", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads one plugin assembly from the executable folder and adds an instance of every type that
    ''' implements TypeLib.IPlugin to ListOfPlugins. A missing file is skipped silently.
    ''' </summary>
    Private Sub LoadPlugin(plugin_name As String)
        Try
            'kompletní popis funkční specifikace je napsány v dokumentu Specifikace UWWTP.docx
            Dim strPluginPathName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, plugin_name)
            If My.Computer.FileSystem.FileExists(strPluginPathName) Then
                Dim objAssembly As System.Reflection.Assembly = Nothing
                objAssembly = System.Reflection.Assembly.LoadFrom(strPluginPathName)
                If Not IsNothing(objAssembly) Then
                    For Each objType As Type In objAssembly.GetTypes()
                        ' Matches the interface by its full name, so a plugin type counts as long
                        ' as it declares an interface with that name.
                        If objType.GetInterface(GetType(TypeLib.IPlugin).FullName) IsNot Nothing Then
                            ' CreateInstance needs a public parameterless constructor. An
                            ' exception here, or from GetTypes, ends the loop for this assembly
                            ' and is logged with plugin_name as the detail.
                            Dim objIPlugin As TypeLib.IPlugin = CType(objAssembly.CreateInstance(objType.FullName), TypeLib.IPlugin)
                            ListOfPlugins.Add(objIPlugin)
                        End If
                    Next objType
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMain:LoadPlugin", ex, plugin_name)
        End Try
    End Sub
    ''' <summary>
    ''' Resets every user setting to its default, then overwrites the values present in unEdApp.xml
    ''' in the application-data folder. An exception on any element stops processing of the
    ''' remaining elements, which keep their defaults.
    ''' </summary>
    Private Sub LoadApplicationSettings()
        Try
            ' Defaults are set first so that any element missing from the file, or the whole file,
            ' still leaves usable values.
            PresetApplicationSettingsValues()
            Dim strFilePathName As String = My.Computer.FileSystem.CombinePath(SpecialFolderApplicationData, "unEdApp.xml")
            If My.Computer.FileSystem.FileExists(strFilePathName) Then
                Dim DecodedBytes As Byte() = New Byte(-1) {}
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.Load(strFilePathName)
                Dim xmlDocElement As System.Xml.XmlNode = xmlDoc.DocumentElement 'root element "unEdApp"
                For lElement = 0 To xmlDocElement.ChildNodes.Count - 1
                    Dim strNodeName As String = xmlDocElement.ChildNodes.Item(lElement).Name
                    Select Case strNodeName
                        Case "Language"
                            Dim strLanguageFilePathName As String = xmlDocElement.ChildNodes.Item(lElement).Attributes("value").Value
                            If strLanguageFilePathName.Length > 0 Then
                                ' The file stores only a language file name; it is resolved inside
                                ' the application-data folder and accepted only if that file
                                ' exists.
                                strLanguageFilePathName = My.Computer.FileSystem.CombinePath(SpecialFolderApplicationData, strLanguageFilePathName)
                                If My.Computer.FileSystem.FileExists(strLanguageFilePathName) Then
                                    ApplicationInfo.Language = strLanguageFilePathName
                                End If
                            End If
                        Case "DirectoryPath"
                            Dim strDirectoryPath As String = xmlDocElement.ChildNodes.Item(lElement).Attributes("value").Value
                            If strDirectoryPath.Length > 0 Then
                                ' A stored directory that no longer exists is ignored and the
                                ' default from PresetApplicationSettingsValues stays.
                                If My.Computer.FileSystem.DirectoryExists(strDirectoryPath) Then
                                    ApplicationInfo.DirectoryPath = strDirectoryPath
                                End If
                            End If
                        Case "ProjectName"
                            Dim strProjectName As String = xmlDocElement.ChildNodes.Item(lElement).Attributes("value").Value
                            If strProjectName.Length > 0 Then
                                ' The last project path is kept only when the file still exists,
                                ' so a deleted project leaves ProjectName empty.
                                If My.Computer.FileSystem.FileExists(strProjectName) Then
                                    ApplicationInfo.ProjectName = strProjectName
                                End If
                            End If
                        Case "ConnectionString"
                            Dim strConnectionString As String = xmlDocElement.ChildNodes.Item(lElement).Attributes("value").Value
                            If strConnectionString.Length > 0 Then
                                ApplicationInfo.ConnectionString = strConnectionString
                            End If
                        Case "SelectedObject"
                            Dim xmlElement As System.Xml.XmlNode
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("pen")
                            If Not xmlElement Is Nothing Then
                                ' Relies on objStyle, which InitialisationProcedure creates before
                                ' calling this routine.
                                SelectedObjectPen = objStyle.LoadElementPEN(xmlElement)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("brush")
                            If Not xmlElement Is Nothing Then
                                SelectedObjectBrush = objStyle.LoadElementBRUSH(xmlElement)
                            End If
                        Case "JustEditedObject"
                            Dim xmlElement As System.Xml.XmlNode
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("pen")
                            If Not xmlElement Is Nothing Then
                                JustEditedObjectPen = objStyle.LoadElementPEN(xmlElement)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("brush")
                            If Not xmlElement Is Nothing Then
                                JustEditedObjectBrush = objStyle.LoadElementBRUSH(xmlElement)
                            End If
                        Case "RegionToConnection"
                            ' CBool parses the "True"/"False" text written by
                            ' SaveApplicationSettings. A missing show attribute throws and ends
                            ' the loop.
                            bShowRegionToConnection = CBool(xmlDocElement.ChildNodes.Item(lElement).Attributes("show").Value)
                            Dim xmlElement As System.Xml.XmlNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("pen")
                            If Not xmlElement Is Nothing Then
                                RegionToConnectionPen = objStyle.LoadElementPEN(xmlElement)
                            End If
                        Case "PointToConnection"
                            bShowPointToConnection = CBool(xmlDocElement.ChildNodes.Item(lElement).Attributes("show").Value)
                            Dim xmlElement As System.Xml.XmlNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("pen")
                            If Not xmlElement Is Nothing Then
                                PointToConnectionPen = objStyle.LoadElementPEN(xmlElement)
                            End If
                        Case "MDIForm"
                            Dim xmlElement As System.Xml.XmlNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("rect")
                            If Not xmlElement Is Nothing Then
                                MDIFormRect.X = CInt(xmlElement.Attributes("x").Value)
                                MDIFormRect.Y = CInt(xmlElement.Attributes("y").Value)
                                MDIFormRect.Width = CInt(xmlElement.Attributes("width").Value)
                                MDIFormRect.Height = CInt(xmlElement.Attributes("height").Value)
                                ' Falls back to 90 % of the working area with a 5 % offset when
                                ' width is below X or height is below Y. For a 1920×1040 working
                                ' area this gives width 1728, height 936, X 96 and Y 52.
                                If MDIFormRect.Width - MDIFormRect.X < 0 OrElse MDIFormRect.Height - MDIFormRect.Y < 0 Then
                                    'IF CONDITION is met then set default SIZE
                                    MDIFormRect.Width = CInt(0.9 * My.Computer.Screen.WorkingArea.Width)
                                    MDIFormRect.Height = CInt(0.9 * My.Computer.Screen.WorkingArea.Height)
                                    MDIFormRect.X = CInt(0.05 * My.Computer.Screen.WorkingArea.Width)
                                    MDIFormRect.Y = CInt(0.05 * My.Computer.Screen.WorkingArea.Height)
                                End If
                                ' Sizes under 100 pixels are raised to 640×480, independently for
                                ' width and height.
                                If MDIFormRect.Width < 100 Then MDIFormRect.Width = 640
                                If MDIFormRect.Height < 100 Then MDIFormRect.Height = 480
                            End If
                        Case "Settings"
                            Dim xmlElement As System.Xml.XmlNode = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("TransparentAlphaValue")
                            If Not xmlElement Is Nothing Then
                                ' CByte accepts 0 to 255; a larger value throws, ending the loop,
                                ' while settings read earlier are kept.
                                TransparentAlphaValue = CByte(xmlElement.Attributes("value").Value)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("DirectionArrowHeight")
                            If Not xmlElement Is Nothing Then
                                ' Passing the text through StringToNumber lets a value saved under
                                ' a culture with a different decimal separator still convert.
                                DirectionArrowHeight = CSng(StringToNumber(xmlElement.Attributes("value").Value))
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("EditSystemFeaturesOnly")
                            If Not xmlElement Is Nothing Then
                                bEditSystemFeaturesOnly = CBool(xmlElement.Attributes("value").Value)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("MouseUpShiftKeyShowProperties")
                            If Not xmlElement Is Nothing Then
                                bMouseUpShiftKeyShowProperties = CBool(xmlElement.Attributes("value").Value)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("RewriteDefaultAttributesWhenLoadingProject")
                            If Not xmlElement Is Nothing Then
                                bRewriteDefaultAttributesWhenLoadingProject = CBool(xmlElement.Attributes("value").Value)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("GeocodingSnapTolerance")
                            If Not xmlElement Is Nothing Then
                                GeocodingSnapTolerance = CSng(StringToNumber(xmlElement.Attributes("value").Value))
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("UsePolylineEditor")
                            If Not xmlElement Is Nothing Then
                                bUsePolylineEditor = CBool(xmlElement.Attributes("value").Value)
                            End If
                            xmlElement = xmlDocElement.ChildNodes.Item(lElement).SelectSingleNode("DrawLegendOfThematicMaps")
                            If Not xmlElement Is Nothing Then
                                bDrawLegendOfThematicMaps = CBool(xmlElement.Attributes("value").Value)
                            End If
                        Case Else
                    End Select
                Next lElement
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMain:LoadApplicationSettings", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Default values for every setting that LoadApplicationSettings and SaveApplicationSettings
    ''' handle. Colours and line styles of selection and edit highlighting are defined here.
    ''' </summary>
    Private Sub PresetApplicationSettingsValues()
        Try
            ApplicationInfo.Language = "" 'nemůže být string.empty, ale jenom vlastně "blank"
            ApplicationInfo.DirectoryPath = SpecialFolderMyDocuments 'Ve standardním doumentu fakt nechci aby byly projekty, V tomto defaultním adresáři by se také neměly objevovat dialogy při SAVE jako atd.
            ApplicationInfo.ProjectName = "" 'při spuštění neexistuje projekt
            ' {0} is a placeholder for the data source file and must be filled with String.Format
            ' before use.
            ApplicationInfo.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';" 'formát defaultního formátu connection stringu pro OLEDB
            SelectedObjectPen = New Style.clsPen(Drawing2D.DashStyle.Solid, 5, Color.Red)
            SelectedObjectBrush = New Style.clsBrush(TypeLib.enumBrushType.SolidColor, Color.Red, Color.White, Drawing2D.HatchStyle.Cross)
            JustEditedObjectPen = New Style.clsPen(Drawing2D.DashStyle.Solid, 5, Color.Magenta)
            JustEditedObjectBrush = New Style.clsBrush(TypeLib.enumBrushType.Hatched, Color.Magenta, Color.White, Drawing2D.HatchStyle.Cross)
            bShowRegionToConnection = True
            RegionToConnectionPen = New Style.clsPen(Drawing2D.DashStyle.Dot, 1, Color.Blue)
            bShowPointToConnection = True
            PointToConnectionPen = New Style.clsPen(Drawing2D.DashStyle.Dash, 1, Color.Yellow)
            ' The default window covers 90 % of the primary working area, offset by 5 % on each
            ' axis, matching the fallback in LoadApplicationSettings.
            MDIFormRect.Width = CInt(0.9 * My.Computer.Screen.WorkingArea.Width)
            MDIFormRect.Height = CInt(0.9 * My.Computer.Screen.WorkingArea.Height)
            MDIFormRect.X = CInt(0.05 * My.Computer.Screen.WorkingArea.Width)
            MDIFormRect.Y = CInt(0.05 * My.Computer.Screen.WorkingArea.Height)
            TransparentAlphaValue = 100
            DirectionArrowHeight = 2
            bEditSystemFeaturesOnly = False
            bMouseUpShiftKeyShowProperties = True
            bRewriteDefaultAttributesWhenLoadingProject = False
            GeocodingSnapTolerance = 0.01
            bUsePolylineEditor = False
            bDrawLegendOfThematicMaps = False
        Catch ex As Exception
            GlobalWriteError("unEdMain:PresetApplicationSettingsValues", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes all user settings to unEdApp.xml in the application-data folder, replacing the file.
    ''' The element names and attributes mirror exactly what LoadApplicationSettings reads back.
    ''' </summary>
    Private Sub SaveApplicationSettings()
        Try
            Dim strFilePathName As String = My.Computer.FileSystem.CombinePath(SpecialFolderApplicationData, "unEdApp.xml")
            Dim xmlDoc As New System.Xml.XmlDocument 'Create an XML Declaration. 
            Dim xmlDeclaration As System.Xml.XmlDeclaration
            xmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)         'Add the new node to the document. 
            ' The declared encoding is the system default code page; XmlDocument.Save writes the
            ' file in the encoding named in its declaration.
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)         'Create the root element 
            Dim xmlElement As System.Xml.XmlElement
            Dim xmlRootElement As System.Xml.XmlElement
            Dim xmlChildElement As System.Xml.XmlElement
            xmlRootElement = xmlDoc.CreateElement("unEdApp")
            xmlDoc.AppendChild(xmlRootElement)
            xmlElement = xmlDoc.CreateElement("Language")
            ' Only values longer than 20 characters are treated as a full path and reduced to a
            ' file name. Shorter values, including the blank default, are saved empty, and loading
            ' re-prefixes the application-data folder.
            If ApplicationInfo.Language.Length > 20 Then
                Dim finLanguagefi As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(ApplicationInfo.Language)
                xmlElement.SetAttribute("value", finLanguagefi.Name)
            Else
                xmlElement.SetAttribute("value", "")
            End If
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("DirectoryPath")
            ' The directory and project paths are written in full; loading accepts them only if
            ' they still exist.
            xmlElement.SetAttribute("value", ApplicationInfo.DirectoryPath)
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("ProjectName")
            xmlElement.SetAttribute("value", ApplicationInfo.ProjectName)
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("ConnectionString")
            xmlElement.SetAttribute("value", ApplicationInfo.ConnectionString)
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("SelectedObject")
            ' SaveElementPEN and SaveElementBRUSH produce the pen and brush child nodes that
            ' LoadElementPEN and LoadElementBRUSH parse on the next start.
            xmlElement.AppendChild(objStyle.SaveElementPEN(xmlDoc, SelectedObjectPen))
            xmlElement.AppendChild(objStyle.SaveElementBRUSH(xmlDoc, SelectedObjectBrush))
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("JustEditedObject")
            xmlElement.AppendChild(objStyle.SaveElementPEN(xmlDoc, JustEditedObjectPen))
            xmlElement.AppendChild(objStyle.SaveElementBRUSH(xmlDoc, JustEditedObjectBrush))
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("RegionToConnection")
            ' Boolean.ToString writes "True" or "False", which CBool accepts on loading.
            xmlElement.SetAttribute("show", bShowRegionToConnection.ToString)
            xmlElement.AppendChild(objStyle.SaveElementPEN(xmlDoc, RegionToConnectionPen))
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("PointToConnection")
            xmlElement.SetAttribute("show", bShowPointToConnection.ToString)
            xmlElement.AppendChild(objStyle.SaveElementPEN(xmlDoc, PointToConnectionPen))
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("MDIForm")
            xmlChildElement = xmlDoc.CreateElement("rect")
            xmlChildElement.SetAttribute("x", MDIFormRect.X.ToString)
            xmlChildElement.SetAttribute("y", MDIFormRect.Y.ToString)
            xmlChildElement.SetAttribute("width", MDIFormRect.Width.ToString)
            xmlChildElement.SetAttribute("height", MDIFormRect.Height.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlRootElement.AppendChild(xmlElement)
            xmlElement = xmlDoc.CreateElement("Settings")
            xmlChildElement = xmlDoc.CreateElement("TransparentAlphaValue")
            xmlChildElement.SetAttribute("value", TransparentAlphaValue.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("DirectionArrowHeight")
            xmlChildElement.SetAttribute("value", DirectionArrowHeight.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("EditSystemFeaturesOnly")
            xmlChildElement.SetAttribute("value", bEditSystemFeaturesOnly.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("MouseUpShiftKeyShowProperties")
            xmlChildElement.SetAttribute("value", bMouseUpShiftKeyShowProperties.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("RewriteDefaultAttributesWhenLoadingProject")
            xmlChildElement.SetAttribute("value", bRewriteDefaultAttributesWhenLoadingProject.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("GeocodingSnapTolerance")
            ' The single is formatted with the current culture, so the separator may be a comma.
            ' Loading routes this text through StringToNumber to cope with that.
            xmlChildElement.SetAttribute("value", GeocodingSnapTolerance.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("UsePolylineEditor")
            xmlChildElement.SetAttribute("value", bUsePolylineEditor.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlChildElement = xmlDoc.CreateElement("DrawLegendOfThematicMaps")
            xmlChildElement.SetAttribute("value", bDrawLegendOfThematicMaps.ToString)
            xmlElement.AppendChild(xmlChildElement)
            xmlRootElement.AppendChild(xmlElement)
            xmlDoc.Save(strFilePathName)

        Catch ex As Exception
            GlobalWriteError("unEdMain:SaveApplicationSettings", ex)
        End Try
    End Sub
#End Region

#Region "functions to get info about loaded unEd Application"
    ''' <summary>
    ''' Returns the folder that contains the project file, or an empty string when no project is
    ''' open or the path cannot be resolved.
    ''' </summary>
    Public Function GetProjectDirectory() As String
        'Return project directory
        'project directory is stored in ApplicationInfo.ProjectName which is file path to project data file
        Try
            If ApplicationInfo.ProjectName.Length > 0 Then
                Return My.Computer.FileSystem.GetFileInfo(ApplicationInfo.ProjectName).DirectoryName
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMain:GetProjectDirectory", ex)
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Builds a display list of component file names: core assemblies, each loaded plugin,
    ''' product-specific libraries, then third-party libraries. An entry containing a semicolon
    ''' carries a label before it and a path after it. An entry ending in a semicolon is a label for
    ''' the names that follow.
    ''' </summary>
    Public Function GetListOfUsedLibraries() As List(Of String)
        Dim list_of_used_libraries As List(Of String) = {"sellaTia.exe",
                                      "sellaTia.TypeLib.dll",
                                      "sellaTia.Style.dll"}.ToList
        'plugin
        If Not ListOfPlugins Is Nothing AndAlso ListOfPlugins.Count > 0 Then
            For i = 0 To ListOfPlugins.Count - 1
                ' Plugins contribute whatever their AssemblyName property reports, in load order.
                list_of_used_libraries.Add(ListOfPlugins.Item(i).AssemblyName)
            Next i
        End If
        If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
            list_of_used_libraries.AddRange({"sellaTia.Common.dll",
                                      "sellaTia.LongProfile.dll",
                                      "HydraVyp.Profile.dll"})
        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
            list_of_used_libraries.Add("unEd.Desire.dll")
        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
            list_of_used_libraries.Add("unEd.VUMPEVAK.dll")
        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
            list_of_used_libraries.Add("unEd.Patok.dll")
        End If
        list_of_used_libraries.AddRange({"haspms32.dll",
                                          "HDP_KMSC.dll"})
        'these are libraries in same directory as that from which unEd runs
        list_of_used_libraries.AddRange({"WeifenLuo.WinFormsUI.Docking.dll",
                                         "SpreadsheetGear.dll",
                                         "ZedGraph.dll",
                                         "clipper_library.dll",
                                         "laszip.net.dll"})
        list_of_used_libraries.Add("ADO.NET for SQLite;System.Data.SQLite.dll")
        list_of_used_libraries.AddRange({"OSGeo.GDAL;",
                                         "gdal_csharp.dll",
                                         "ogr_csharp.dll"})
        list_of_used_libraries.AddRange({"Free Spire.Office for .NET;",
                                         "Spire.Doc.dll",
                                         "Spire.XLS.dll"})

        list_of_used_libraries.Add("MIKE SDK;mike.sdk\DHI.Mike1D.ResultDataAccess.dll")
        Return list_of_used_libraries
    End Function
#End Region

#Region "functions and subs of General Object and page attributes, numbers, strings etc"
    ''' <summary>
    ''' Sets a colour on an IColor through a local copy and writes the reference back to the ByRef
    ''' argument. Errors are logged, not raised.
    ''' </summary>
    Public Sub SetValueOfColor(c As Color, ByRef ic As TypeLib.IColor)
        'Teoreticky: pokud je color typu SystemColor, pak je tato barva převzata z Systému -> Appearence
        '            pokud je color typu clsColor, pak je vždy samostatná (ColorPalette)
        Try
            Dim color_d As TypeLib.IColor = ic
            color_d.SetColor(c)
            ' Reassigning the ByRef parameter makes the caller's variable hold the changed object.
            ic = color_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:SetValueOfColor", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Changes only the fore or back colour of a brush, chosen by IsForeColor. The colour is read,
    ''' changed and assigned back through the property, so the change reaches the brush even when
    ''' the getter hands back a separate object.
    ''' </summary>
    Public Sub SetValueOfColor(c As Color, ByRef ib As TypeLib.IBrush, Optional IsForeColor As Boolean = True)
        Try
            Dim brush_d As TypeLib.IBrush = ib
            Dim color_fore As TypeLib.IColor = brush_d.ForeColor
            Dim color_back As TypeLib.IColor = brush_d.BackColor
            If IsForeColor Then
                color_fore.SetColor(c)
                brush_d.ForeColor = color_fore
            Else
                color_back.SetColor(c)
                brush_d.BackColor = color_back
            End If
            ib = brush_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:SetValueOfColor", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same read-change-assign-back pattern for the colour of a pen; the width and style are
    ''' untouched.
    ''' </summary>
    Public Sub SetValueOfColor(c As Color, ByRef ip As TypeLib.IPen)
        Try
            Dim pen_d As TypeLib.IPen = ip
            Dim color_def As TypeLib.IColor = pen_d.Color
            color_def.SetColor(c)
            pen_d.Color = color_def
            ip = pen_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:SetValueOfColor", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for a font colour.
    ''' </summary>
    Public Sub SetValueOfColor(c As Color, ByRef f As TypeLib.IFont)
        Try
            Dim font_d As TypeLib.IFont = f
            Dim color_def As TypeLib.IColor = font_d.Color
            color_def.SetColor(c)
            font_d.Color = color_def
            f = font_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:SetValueOfColor", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies all colour data from source into target using IColor.Copy, then writes the result
    ''' back to the caller's variable.
    ''' </summary>
    Public Sub CopyColorToObject(source As TypeLib.IColor, ByRef target As TypeLib.IColor)
        'source is IColor
        'target is IColor
        Try
            Dim target_d As TypeLib.IColor = target
            target_d.Copy(source)
            target = target_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:CopyColorToObject", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies source into either the fore or back colour of a brush, selected by IsForeColor, and
    ''' assigns it back through the property.
    ''' </summary>
    Public Sub CopyColorToObject(source As TypeLib.IColor, ByRef target As TypeLib.IBrush, Optional IsForeColor As Boolean = True)
        'source is IColor
        'target is IBrush
        Try
            Dim brush_d As TypeLib.IBrush = target
            Dim color_fore As TypeLib.IColor = brush_d.ForeColor
            Dim color_back As TypeLib.IColor = brush_d.BackColor
            If IsForeColor Then
                color_fore.Copy(source)
                brush_d.ForeColor = color_fore
            Else
                color_back.Copy(source)
                brush_d.BackColor = color_back
            End If
            target = brush_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:CopyColorToObject", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the colour into a pen. The optional width is applied only when greater than zero, so
    ''' the default 0 keeps the pen's current width.
    ''' </summary>
    Public Sub CopyColorToObject(source As TypeLib.IColor, ByRef target As TypeLib.IPen, Optional width As Single = 0)
        'source is IColor
        'target is pen
        Try
            Dim pen_d As TypeLib.IPen = target
            Dim color_def As TypeLib.IColor = pen_d.Color
            color_def.Copy(source)
            pen_d.Color = color_def
            If width > 0 Then
                pen_d.Width = width
            End If
            target = pen_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:CopyColorToObject", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the colour into a font through the same write-back pattern.
    ''' </summary>
    Public Sub CopyColorToObject(source As TypeLib.IColor, ByRef target As TypeLib.IFont)
        'source is Object of type IColor
        'target is font
        Try
            Dim font_d As TypeLib.IFont = target
            Dim color_def As TypeLib.IColor = font_d.Color
            color_def.Copy(source)
            font_d.Color = color_def
            target = font_d
        Catch ex As Exception
            GlobalWriteError("unEdMain:CopyColorToObject", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns pixels per millimetre from horizontal DPI: at 96 DPI this is 96 / 25.4 ≈ 3.78. If
    ''' anything fails the result stays 1, so callers get a neutral scale instead of an error.
    ''' </summary>
    Public Function Get_NoPXInMM_X(Optional g As Graphics = Nothing) As Single
        'this function is used to compute the number of pixels in mm based on grahic area
        Dim NoPxInMM As Single = 1
        Try
            If g Is Nothing Then
                ' With no Graphics supplied, one is created for the screen via a zero window
                ' handle.
                g = Graphics.FromHwnd(IntPtr.Zero)
            End If
            NoPxInMM = CSng(g.DpiX / 25.4)
        Catch x As Exception
        End Try
        Return NoPxInMM
    End Function
    ''' <summary>
    ''' Turns a value into text for SQL by forcing "." as the decimal separator. Values that
    ''' IsNumeric rejects are returned exactly as ToString gives them.
    ''' </summary>
    Public Function GetSQLFormOfNumber(obj As Object) As String
        'Function returns String which is SQL form of number (or string itself)
        'In SQL statements floating point number must be with "." point not with "," point (or others)
        'Function changes number to SQL form
        Dim strText As String = String.Empty
        Try
            strText = obj.ToString
            If IsNumeric(obj) Then
                Dim strDecSep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                ' Example: with a culture that uses "," the double 1.5 prints as "1,5" and becomes
                ' "1.5".
                If strText.Contains(strDecSep) Then strText = strText.Replace(strDecSep, ".")
            End If
        Catch ex As Exception
            GlobalWriteError("unEdMain:GetSQLFormOfNumber", ex)
        End Try
        Return strText
    End Function
    ''' <summary>
    ''' Rewrites numeric text so it parses under the current culture, and returns the rewritten
    ''' text, not a number; callers convert it with CSng or similar. Text that already parses is
    ''' returned unchanged.
    ''' </summary>
    Public Function StringToNumber(ByVal strText As String) As String
        'Convert string to number
        'funkce nastaví string do formátu udaném znaake current culture
        Dim strSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim listOfCharSeparator As String() = {".", ",", "#"}
        Dim f0 As Double = 0
        If Not Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, f0) Then
            'string se nepodařilo převést do čísla
            'Change decimal separator
            For i = 0 To listOfCharSeparator.Length - 1
                ' Replacements accumulate across passes. With "," as the current separator, "2.5"
                ' fails to parse, the first pass turns "." into ",", "2,5" parses and the loop
                ' stops. If no pass succeeds, every ".", "," and "#" has been turned into the
                ' current separator.
                strText = strText.Replace(listOfCharSeparator(i), strSeparator)
                If Double.TryParse(strText, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, f0) Then
                    Exit For
                End If
            Next
        End If
        Return strText
    End Function
    ''' <summary>
    ''' Strips accents by splitting each character into its base letter and combining marks (form
    ''' D), dropping the non-spacing marks, then recombining (form C). For example, "č" becomes "c".
    ''' </summary>
    Public Function RemoveDiacritismFromText(input_text As String) As String
        'Diacritic marks may cause an error when names of columns or tables are created in SQL statements
        Dim normalizedString As String = input_text.Normalize(System.Text.NormalizationForm.FormD)
        Dim stringBuilder As New System.Text.StringBuilder()
        For i = 0 To normalizedString.Length - 1
            If Globalization.CharUnicodeInfo.GetUnicodeCategory(normalizedString(i)) = Globalization.UnicodeCategory.NonSpacingMark Then
                'nemaluj 
            Else
                stringBuilder.Append(normalizedString(i))
            End If
        Next
        Return stringBuilder.ToString().Normalize(System.Text.NormalizationForm.FormC)
    End Function
    ''' <summary>
    ''' Makes an identifier from ASCII letters, digits and underscores only. Spaces become
    ''' underscores first and every other character is dropped; for example, "my table-1" gives
    ''' "my_table1". An empty input, or one with no valid character left, returns an empty string.
    ''' </summary>
    Friend Function RemoveOrReplaceSpecialCharacters(input_text As String) As String
        If input_text.Contains(" ") Then input_text = input_text.Replace(" ", "_")
        If input_text.Length > 0 Then
            ' ASCII encoding turns each non-ASCII character into "?", which the filter below then
            ' drops. Diacritics should therefore be removed beforehand, as
            ' AdjustTableNameColumnName does.
            Dim DecodedBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(input_text)
            Dim listOfValidCharacters As New List(Of Byte)
            For i = 0 To DecodedBytes.Length - 1
                ' Kept byte ranges: 48–57 digits, 65–90 upper-case letters, 95 underscore, 97–122
                ' lower-case letters.
                If 47 < DecodedBytes(i) AndAlso DecodedBytes(i) < 58 Then
                    listOfValidCharacters.Add(DecodedBytes(i))
                ElseIf 64 < DecodedBytes(i) AndAlso DecodedBytes(i) < 91 Then
                    listOfValidCharacters.Add(DecodedBytes(i))
                ElseIf DecodedBytes(i) = 95 Then
                    listOfValidCharacters.Add(DecodedBytes(i))
                ElseIf 96 < DecodedBytes(i) AndAlso DecodedBytes(i) < 123 Then
                    listOfValidCharacters.Add(DecodedBytes(i))
                End If
            Next
            If listOfValidCharacters.Count > 0 Then Return System.Text.Encoding.ASCII.GetString(listOfValidCharacters.ToArray)
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Produces a usable table or column name: accents removed, invalid characters dropped, a
    ''' leading "sqlite_" cut off, and "N" prefixed before a leading digit. For example, "5 m" gives
    ''' "5_m" and then "N5_m".
    ''' </summary>
    Friend Function AdjustTableNameColumnName(strName As String) As String
        strName = RemoveDiacritismFromText(strName)
        strName = RemoveOrReplaceSpecialCharacters(strName)
        'It is not allowed to use "sqlite_" to tuple of characters beginning of name variable
        If strName.Length > 6 AndAlso strName.Contains("sqlite_") AndAlso strName.Substring(0, 7).ToLower.Equals("sqlite_") Then
            If strName.Count > 7 Then
                strName = strName.Remove(0, 7)
            Else
                ' A name that was exactly "sqlite_" becomes empty here and then receives the
                ' time-based fallback below.
                strName = String.Empty
            End If
        End If
        'It must be check if first letter is not number!!!
        If strName.Length > 0 Then
            Dim DecodedBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(strName)
            If 47 < DecodedBytes(0) AndAlso DecodedBytes(0) < 58 Then
                strName = "N" & strName
            End If
        End If
        ' Fallback when nothing usable remains, built from the current time down to hundredths of
        ' a second, for example "Now_14_05_09_37".
        If strName.Length < 1 Then strName = "Now_" & Now.ToString("HH_mm_ss_ff")
        Return strName
    End Function
#End Region

#Region "functions resolving general parameters of OS, printers, application and computer"
    ''' <summary>
    ''' Returns True with the printer name in the ByRef argument if the default printer is valid,
    ''' otherwise the first valid installed printer. It returns False when none is valid or an
    ''' exception occurs.
    ''' </summary>
    Public Function IsPrinterInstalled(Optional ByRef printer_name As String = "") As Boolean
        IsPrinterInstalled = False
        Try
            Dim pd As New Printing.PrinterSettings
            If pd.PrinterName.Length > 0 AndAlso pd.IsValid Then
                printer_name = pd.PrinterName
                Return True
            End If
            Dim str_printer As String = String.Empty
            For Each str_printer In Printing.PrinterSettings.InstalledPrinters
                ' Reusing one PrinterSettings object, each installed name is assigned in turn and
                ' IsValid tells whether it can be used.
                pd.PrinterName = str_printer.ToString
                If pd.PrinterName.Length > 0 AndAlso pd.IsValid Then
                    printer_name = pd.PrinterName
                    Return True
                End If
            Next str_printer
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Puts the selected cells on the clipboard as text, which the grid formats tab-separated. With
    ''' nothing selected GetClipboardContent returns Nothing and the clipboard is left untouched.
    ''' </summary>
    Public Sub DataGridViewCopyData(DataGrid As DataGridView)
        'Copy selected cels in DataGrid to Clipboard as TAB separated text 
        Dim content As DataObject = DataGrid.GetClipboardContent
        If content Is Nothing Then Exit Sub
        Clipboard.SetText(content.GetText)
    End Sub
    ''' <summary>
    ''' Pastes tab- and CRLF-separated clipboard text into the grid, starting at the top-left
    ''' selected cell. It can grow RowCount when asked, skips read-only cells and converts each
    ''' value to the cell's ValueType.
    ''' </summary>
    Public Sub DataGridViewPasteData(ByRef DataGrid As DataGridView, Optional boolAddRowsIfNeeded As Boolean = False)
        'Past text data from Clipboard text to datagrid
        Try
            Dim arrSrcRows As String() = Clipboard.GetText.Split({vbCrLf}, StringSplitOptions.None)
            If arrSrcRows.Length < 1 Then Exit Sub
            ' Spreadsheet copies usually end with a CRLF, which leaves a blank last element; it is
            ' removed so it does not count as a row.
            If arrSrcRows(arrSrcRows.Length - 1).Trim.Length < 1 Then
                Dim l As List(Of String) = arrSrcRows.ToList
                l.RemoveAt(l.Count - 1)
                arrSrcRows = l.ToArray
            End If
            If arrSrcRows.Length < 1 Then Exit Sub
            ' The start is the smallest row and the smallest column over all selected cells. With
            ' no selection Min throws and the handler logs it, so nothing is pasted.
            Dim RowStart As Integer = (From data In DataGrid.SelectedCells Select CType(data, DataGridViewCell).RowIndex).ToList.Min
            Dim ColStart As Integer = (From data In DataGrid.SelectedCells Select CType(data, DataGridViewCell).ColumnIndex).ToList.Min
            Dim gridCell As DataGridViewCell
            ' Example: RowCount 10, start row 8 and 4 rows of text leaves room for 2, so with
            ' boolAddRowsIfNeeded RowCount grows by 2 to 12.
            If DataGrid.RowCount - RowStart < arrSrcRows.Length Then
                'do we need more rows?
                If boolAddRowsIfNeeded Then
                    DataGrid.RowCount += arrSrcRows.Length - (DataGrid.RowCount - RowStart)
                End If
            End If
            For Each strSrcRow As String In arrSrcRows
                ' Without added rows, pasting stops at the last grid row; columns past the last
                ' grid column are skipped likewise.
                If RowStart >= DataGrid.RowCount Then Exit For
                ' Empty source rows are skipped but still advance RowStart, since the increment
                ' sits after Continue For, so blank lines in the text leave the matching grid rows
                ' unchanged.
                If strSrcRow.Length < 1 Then Continue For
                Dim arrCell As String() = strSrcRow.Split(CChar(vbTab))
                For i = 0 To arrCell.Length - 1
                    If ColStart + i >= DataGrid.ColumnCount Then Exit For
                    gridCell = DataGrid.Item(ColStart + i, RowStart)
                    If Not gridCell.ReadOnly Then
                        ' A cell is written only when its text differs, to avoid needless change
                        ' events. Convert.ChangeType throws on text the cell type cannot take, and
                        ' the handler then stops the whole paste.
                        If gridCell.Value Is Nothing OrElse Not String.Equals(gridCell.Value.ToString, arrCell(i)) Then
                            gridCell.Value = Convert.ChangeType(arrCell(i), gridCell.ValueType)
                        End If
                    End If
                Next
                RowStart += 1
            Next strSrcRow
        Catch ex As Exception
            GlobalWriteError("unEdMain:DataGridViewPasteData", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows a message box owned by a temporary 1×1 form made topmost, so the box appears above
    ''' other windows. The result is returned after the helper form is disposed.
    ''' </summary>
    Public Function ShowMessageBoxAsTopmost(message As String, title As String, buttons As MessageBoxButtons, Optional icons As MessageBoxIcon = MessageBoxIcon.None) As DialogResult
        Dim objTopmostForm As Form = New Form
        objTopmostForm.Size = New Size(1, 1)
        objTopmostForm.StartPosition = FormStartPosition.Manual
        Dim rect As System.Drawing.Rectangle = SystemInformation.VirtualScreen
        ' The helper form is placed from the virtual screen bounds plus 10 pixels, so it does not
        ' sit over the working area.
        objTopmostForm.Location = New System.Drawing.Point(rect.Bottom + 10, rect.Right + 10)
        objTopmostForm.Show()
        objTopmostForm.Focus()
        objTopmostForm.BringToFront()
        objTopmostForm.TopMost = True
        Dim result As DialogResult = MessageBox.Show(objTopmostForm, message, title, buttons, icons)
        objTopmostForm.Dispose()
        Return result
    End Function
    ''' <summary>
    ''' Replaces the caller's HelpProvider with a new one that opens the topic named after the
    ''' control, "&lt;control name&gt;.htm", inside unEd_Help.chm.
    ''' </summary>
    Public Sub SetHelpNavigatorAttributes(ByRef hlp As HelpProvider, ctl As Control)
        Try
            hlp = New HelpProvider()
            hlp.SetHelpNavigator(ctl, HelpNavigator.Topic)
            hlp.HelpNamespace = "unEd_Help.chm"
            hlp.SetHelpKeyword(ctl, ctl.Name & ".htm")
        Catch ex As Exception
            GlobalWriteError("unEdMain:SetHelpNavigatorAttributes", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Formats an error or info entry, shows it at the top of the docked error log form when that
    ''' form is open, and appends it to the log file when the writer exists. The form is located by
    ''' type among the main form's dock contents.
    ''' </summary>
    Public Sub GlobalWriteError(ProcedureName As String, ex As Exception, Optional AddInfo As String = "", Optional AssemblyName As String = "unEd")
        'Write error with STACK TRACE to FrmErrorLog instance and vice versa
        'every GlobalWriteError will be written to error log file
        Dim sb As New System.Text.StringBuilder
        ' Looks up the main form by name; when it is not open, the entry goes only to the file.
        Dim mdiForm As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
        Dim frmErrLog As unEdFrmErrorLog = Nothing
        If Not mdiForm Is Nothing AndAlso mdiForm.dockPanel.Contents.Count > 0 Then
            For i = 0 To mdiForm.dockPanel.Contents.Count - 1
                If mdiForm.dockPanel.Contents.Item(i).GetType Is GetType(unEdFrmErrorLog) Then
                    frmErrLog = CType(mdiForm.dockPanel.Contents.Item(i), unEdFrmErrorLog)
                    Exit For
                End If
            Next i
        End If
        ' An empty procedure name with AddInfo is the info mode: only "Info: …" is produced, with
        ' no exception text, timestamp or procedure header.
        If ProcedureName.Length < 1 AndAlso AddInfo.Length > 0 Then
            sb.AppendLine(String.Format("Info: {0}", AddInfo))
            If Not frmErrLog Is Nothing Then
                frmErrLog.lstView.Items.Insert(0, sb.ToString)
                frmErrLog.lstView.TopIndex = 0
                ' The log window is re-docked at the bottom whenever an entry is added, which also
                ' brings it back if it was docked elsewhere.
                If frmErrLog.DockState <> DockState.DockBottom Then frmErrLog.DockState = DockState.DockBottom
            End If
        Else
            If Not ex Is Nothing Then
                If Not ex.Message Is Nothing AndAlso ex.Message.Length > 0 Then
                    If Not ex.Source Is Nothing AndAlso ex.Source.Length > 0 Then
                        ' The exception source, when present, precedes the message, and the
                        ' optional detail follows on its own line.
                        sb.AppendLine(ex.Source & " - " & ex.Message)
                    Else
                        sb.AppendLine(ex.Message)
                    End If
                End If
            End If
            If AddInfo.Length > 0 Then
                sb.AppendLine(String.Format("Detail: {0}", AddInfo))
            End If
            ' The list view receives the text before the stack trace and headers are added, so the
            ' form shows a short entry while the file gets the full one.
            If Not frmErrLog Is Nothing Then
                frmErrLog.lstView.Items.Insert(0, sb.ToString)
                frmErrLog.lstView.TopIndex = 0
                If frmErrLog.DockState <> DockState.DockBottom Then frmErrLog.DockState = DockState.DockBottom
            End If
            If Not ex Is Nothing Then
                If Not ex.StackTrace Is Nothing AndAlso ex.StackTrace.Length > 0 Then sb.AppendLine(ex.StackTrace.ToString)
            End If
            ' Headers are inserted at position 0, so the final order is project name, assembly
            ' with date and time, procedure, message, detail, stack trace.
            sb.Insert(0, String.Format("Procedure: {0}{1}", ProcedureName, vbCrLf))
            sb.Insert(0, String.Format("{0} ({1} {2}){3}", AssemblyName, DateString, TimeString, vbCrLf))
        End If
        ' The project name header is added in both modes and shows empty when no project is open.
        sb.Insert(0, String.Format("Project name: {0}{1}", ApplicationInfo.ProjectName, vbCrLf))
        If Not error_log_stream_writer Is Nothing Then
            ' Flushed after every entry so the file holds all errors even if the process ends
            ' abruptly.
            error_log_stream_writer.Write(sb.ToString)
            error_log_stream_writer.Flush()
        End If
    End Sub
    ''' <summary>
    ''' Opens a new log file in the product's documents folder, named from the start time to the
    ''' second, for example "_error_" followed by yyyyMMddHHmmss and ".log". It relies on
    ''' SpecialFoldersCheck having already created that folder.
    ''' </summary>
    Private Sub CreateErrorLogStreamWriter()
        error_log_file = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, String.Format("_error_{0}.log", Now.ToString("yyyyMMddHHmmss")))
        Dim uniEncodingError As New UnicodeEncoding
        ' Append is False, so a file of the same name from a start within the same second is
        ' overwritten. UnicodeEncoding writes UTF-16.
        error_log_stream_writer = New StreamWriter(error_log_file, False, uniEncodingError)
    End Sub
    ''' <summary>
    ''' Closes the writer and deletes the log file when it is shorter than 10 bytes, which removes
    ''' logs from sessions that recorded nothing beyond the encoding preamble.
    ''' </summary>
    Private Sub DestroyErrorLogStreamWriter()
        error_log_stream_writer.Close()
        error_log_stream_writer.Dispose()
        error_log_stream_writer = Nothing
        If My.Computer.FileSystem.FileExists(error_log_file) Then
            If My.Computer.FileSystem.GetFileInfo(error_log_file).Length < 10 Then
                My.Computer.FileSystem.DeleteFile(error_log_file)
            End If
        End If
    End Sub
#End Region

End Module
