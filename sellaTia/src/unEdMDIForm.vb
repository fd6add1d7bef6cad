' Main window of the editor. It hosts the DockPanelSuite dock panel that holds map plan, print
' layout, table, dataset explorer, properties and error-log windows, and it passes every menu and
' toolbar command on to shared project modules. Startup runs in a fixed order across Load and
' Shown: initialisation and language first, then window bounds, the command-line project, the
' splash screen, the docked explorer windows, edit restrictions, the property grid and finally the
' project load. Project state lives in shared globals such as ApplicationInfo.ProjectName,
' objTables, objPlans and the history flag, which the open, save and new-project paths all read
' and set. Fan-out helpers pass redraw, zoom and edit marks on to every open plan window.
Imports System.IO
Imports sellaTia.TypeLib
Imports WeifenLuo.WinFormsUI.Docking

Friend Class unEdMDIForm
    Private hlp As HelpProvider
    Private Delegate Sub NoParams()

    ''' <summary>
    ''' Holds the splash form between SplashScreen_Show and SplashScreen_Close. Nothing means no
    ''' splash is open, so the next SplashScreen_Show builds a fresh instance.
    ''' </summary>
    Friend frmSplash As unEdFrmSplash = Nothing
    Private Structure Type_ListItem
        Dim Type As Integer
        Dim TableName As String
    End Structure
#Region "WINDOWS FORM EVENTS"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' DockPanelSuite 3 shows no docked window without a theme.
        Me.dockPanel.Theme = New DockPanelTheme.PlainTheme()
        ' Runs after InitializeComponent so that the help provider attributes are applied to
        ' controls that already exist.
        Call unEdMain.SetHelpNavigatorAttributes(hlp, Me)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub unEdMDIForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Runs before the title and icon lines, which read ApplicationInfo. An exception
            ' anywhere from here to the icon choice skips the rest of Load and is only logged
            ' through GlobalWriteError.
            Call unEdMain.InitialisationProcedure()

            unEdLanguage.UpdateLanguageOfForm(Me, True)
            ' At this point the title has no project part. The " : name" suffix is added later by
            ' the Finally blocks of the open, new and save paths.
            Text = String.Format("{0} ({1})", ApplicationInfo.ProductName, ApplicationInfo.Version)
            'icon
            If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                ' The icon is picked by the first of four upper-cased substrings found in the
                ' product name, tested in this order, so the match ignores case. A product name
                ' that matches none keeps the icon set in the designer.
                Icon = My.Resources.obvebex
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                Icon = My.Resources.desire
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
                Icon = My.Resources.pavouk
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                Icon = My.Resources.patok
            End If

        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:Form_Load", exc, "", "unEd")
        End Try
    End Sub
    Private Sub unEdMDIForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Cursor = Cursors.WaitCursor
            ' The progress bar is shown and reset before any slow startup step, and it is hidden
            ' again only at the end of the handler.
            progress.Visible = True
            progress.Style = ProgressBarStyle.Continuous
            progress.Value = 0

            'write the window size according to the variable
            Width = MDIFormRect.Width
            ' The bounds come from MDIFormRect, which FormClosing fills from Me.Bounds after a
            ' confirmed exit. Refresh repaints at the new size before the slower startup steps
            ' block the UI thread.
            Height = MDIFormRect.Height
            Left = MDIFormRect.X
            Top = MDIFormRect.Y
            Refresh()

            'Load File if Commnadleine Arg
            Call StartOpenProcedure()

            ' Show Splash Screen
            Call SplashScreen_Show()
            ' Show Project Explorer and Properties windows
            Call ShowProjectExplorerAndPropertiesDockedForms()
            ' Restrictions are applied once the docked windows exist, so menu and toolbar states
            ' are correct before the project is loaded.
            Call ApplyEditModeRestriction()
            'Fill the propertygrid control
            Call ConnectPropertyGrid()
            'Open project name
            Cursor = Cursors.WaitCursor
            ' This must come after StartOpenProcedure, which may have put a command-line path into
            ' ApplicationInfo.ProjectName. It must also come after the docked windows are shown,
            ' because RefreshListOfData only looks for the dataset explorer among
            ' dockPanel.Contents. When no name is set, an empty project is loaded instead.
            Call OpenApplicationInfoProjectName()

            Cursor = Cursors.Default
            status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
            progress.Visible = False
            progress.Value = 0
            Cursor = Cursors.Default
            ' The splash closes only after the project has loaded and the status reads ready.
            Call SplashScreen_Close()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:unEdMDIForm_Shown", exc, "", "unEd")
        End Try
    End Sub
    Private Sub unEdMDIForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Every close path passes through this question, including mnuFileExit_Click and the Close
        ' call in mnuHelpUpdate_Click.
        Try
            'ask before exit
            If MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("message.exit_program"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                'save actual size
                MDIFormRect = Me.Bounds

                ' This runs only after a Yes answer. On No the close is cancelled and no project
                ' teardown happens.
                Call unEdMain.TerminationProcedure()
                'OK - exit the program
            Else
                'cancel unloading
                e.Cancel = Not e.Cancel
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:unEdMDIForm_FormClosing", exc, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' The progress bar takes the width the status strip leaves over. On an 800-pixel strip with a
    ''' 300-pixel status label and a 50-pixel hole item it gets 800 - 300 - 50 - 20 = 430 pixels.
    ''' </summary>
    Private Sub unEdMDIForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Resize progress bar
            progress.Width = StatusStrip.Width - status.Width - hole.Width - 20
            'changes place of tool strip container
            If PanelForToolStrips.Controls.Count > 0 Then
                ' The tool strips in PanelForToolStrips are laid left to right in Controls order
                ' with 5-pixel gaps. Widths of 100 and 80 give Left values of 5 and 110.
                For i As Integer = 0 To PanelForToolStrips.Controls.Count - 1
                    If i = 0 Then
                        PanelForToolStrips.Controls(i).Left = 5
                    Else
                        PanelForToolStrips.Controls(i).Left = PanelForToolStrips.Controls(i - 1).Left + PanelForToolStrips.Controls(i - 1).Width + 5
                    End If
                Next
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:unEdMDIForm_Resize", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "STATUS STRIP"
    Private Sub status_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles status.TextChanged
        Try
            ' Uses the same width formula as the Resize handler. It runs again here because a
            ' longer status text leaves less room for the bar.
            progress.Width = StatusStrip.Width - status.Width - hole.Width - 20
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:status_TextChanged", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - PROJECT"
    Private Sub mnuFileNewProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileNewProject.Click
        ' The history flag is raised before the question and lowered in Finally, so it cannot stay
        ' set after a No answer or an exception.
        unEdHistory.IsReSetingHistory = True

        Try
            ' The confirmation text places the menu item's own caption into the localized
            ' run-function message.
            If MessageBox.Show(String.Format(unEdLanguage.UpdateLanguageOfItem("message.run_function"), mnuFileNewProject.Text), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                'load file
                Cursor = Cursors.WaitCursor
                progress.Visible = True
                progress.Value = 0
                'LOAD NEW PROJECT
                Call LoadNewEmptyProject()
                ' LoadNewEmptyProject is called with from_menu True, so open forms are closed and
                ' the docked windows are rebuilt before the template loads.
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileNewProject_Click", exc, "", "unEd")
        Finally
            ' Finally rebuilds the title on every exit path, including a No answer. After a
            ' template load the project name is empty, so the title ends with " : " and no name.
            Text = String.Format("{0} ({1}) : {2}", ApplicationInfo.ProductName, ApplicationInfo.Version, ApplicationInfo.ProjectName)
            unEdHistory.IsReSetingHistory = False
        End Try
    End Sub
    Private Sub mnuFileOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click, toolOpen.Click
        Try
            'getting open file name
            Cursor = Cursors.WaitCursor
            progress.Visible = True
            progress.Value = 0

            Dim ListOfFiles As List(Of String) = Nothing
            ' Only a result of exactly one path opens a project. Nothing or any other count leaves
            ' the current project loaded, though the data list and plan windows below are still
            ' refreshed.
            ListOfFiles = unEdSystemDialogues.ShowOpenFileDialogue(FileTypeCategory.Project, unEdLanguage.UpdateLanguageOfItem("dialogue.open_project"), False, True, "")
            'load file
            If ListOfFiles IsNot Nothing AndAlso ListOfFiles.Count = 1 Then
                ' The path becomes the project name first, because OpenApplicationInfoProjectName
                ' reads only ApplicationInfo.ProjectName and picks the loader from its extension.
                ApplicationInfo.ProjectName = ListOfFiles(0)
                Cursor = Cursors.WaitCursor
                Call OpenApplicationInfoProjectName()
                Cursor = Cursors.Default
            End If
            Call RefreshListOfData()

            ' Every plan document gets IsShown = True again after the load, as on the other load
            ' paths.
            If dockPanel.DocumentsCount > 0 Then
                For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                    frm_plan.IsShown = True
                Next
            End If

            status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
            progress.Visible = False
            progress.Value = 0
            Cursor = Cursors.Default
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileOpen_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSave.Click, mnuFileSave.Click
        unEdHistory.IsReSetingHistory = True
        Try
            Cursor = Cursors.WaitCursor
            progress.Visible = True
            progress.Value = 0
            ' An empty project name, as left after a template load in LoadNewEmptyProject or a
            ' cancelled Save As, leads to Save As after a notice.
            If ApplicationInfo.ProjectName.Length < 1 Then
                'ask for the new name of the project template
                MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.project_has_no_name"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.OK)
                ' The nested handler receives the same sender and e. It raises and lowers the
                ' history flag itself, so the flag is already False when this handler's Finally
                ' lowers it again.
                Call mnuFileSaveAs_Click(sender, e)
            Else
                'save project file, in the format it was opened from
                If My.Computer.FileSystem.GetFileInfo(ApplicationInfo.ProjectName).Extension.ToUpper = ".XML" Then
                    ' The test ignores case, so a project opened from x.xml or x.XML is written
                    ' back as XML. Every other extension, including .mdb and .db files opened
                    ' through other loaders, goes to the SQLite saver.
                    Call unEdDataXML.SaveDataStructureFile()
                Else
                    Call unEdDataSQLite.SaveSQLiteDataFile()
                End If
            End If
            progress.Visible = False
            progress.Value = 0
            Cursor = Cursors.Default
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileSave_Click", exc, "", "unEd")
        Finally
            Text = String.Format("{0} ({1}) : {2}", ApplicationInfo.ProductName, ApplicationInfo.Version, ApplicationInfo.ProjectName)
            unEdHistory.IsReSetingHistory = False
        End Try
    End Sub
    Private Sub mnuFileSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSaveAs.Click
        unEdHistory.IsReSetingHistory = True
        Try
            'getting open file name
            ApplicationInfo.ProjectName = unEdSystemDialogues.ShowSaveFileDialogue(FileTypeCategory.Project, unEdLanguage.UpdateLanguageOfItem("dialogue.save_project"))
            ' The dialog result is written into ProjectName before this test, so an empty result
            ' also empties the project name, and a later Save will ask for a name again.
            If ApplicationInfo.ProjectName.Length > 0 Then
                Cursor = Cursors.WaitCursor
                progress.Visible = True
                progress.Value = 0
                'delete project file if exists
                If My.Computer.FileSystem.FileExists(ApplicationInfo.ProjectName) Then
                    ' The existing file is deleted first, so the save starts with no file at that
                    ' path (the recycle-bin overload throws under Mono).
                    My.Computer.FileSystem.DeleteFile(ApplicationInfo.ProjectName)
                End If
                'save project file
                Select Case My.Computer.FileSystem.GetFileInfo(ApplicationInfo.ProjectName).Extension.ToUpper
                    ' Format and ToUpper build ".H4DB", which is compared with the upper-cased
                    ' extension. Only this case and ".XML" lead to a save.
                    Case String.Format(".{0}", "h4db").ToUpper
                        Call unEdDataSQLite.SaveSQLiteDataFile()
                    Case ".XML"
                        Call unEdDataXML.SaveDataStructureFile()
                End Select
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileSaveAs_Click", exc, "", "unEd")
        Finally
            Text = String.Format("{0} ({1}) : {2}", ApplicationInfo.ProductName, ApplicationInfo.Version, ApplicationInfo.ProjectName)
            unEdHistory.IsReSetingHistory = False
        End Try
    End Sub
    Private Sub mnuFilePrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilePrint.Click, toolPrint.Click
        Try
            Dim printer_name As String = ""
            ' Without an installed printer an error message is shown and no print dialog opens.
            If unEdMain.IsPrinterInstalled(printer_name) Then
                ' GetType Is compares exact runtime types, so only these three form classes enable
                ' printing and subclasses do not. Any other active document makes the command do
                ' nothing.
                If dockPanel.DocumentsCount > 0 AndAlso (dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) OrElse dockPanel.ActiveDocument.GetType Is GetType(unEdFrmLayout) OrElse dockPanel.ActiveDocument.GetType Is GetType(unEdFrmTableEdit)) Then
                    Dim frm As New unEdFrmPrint
                    frm.FormToPrint = dockPanel.ActiveDocument
                    frm.ShowDialog()
                    ' All plan and layout windows are redrawn once the modal print dialog returns,
                    ' whatever its result.
                    Call PublicRedrawAll()
                End If
            Else
                MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("message.no_printer_installed"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFilePrint_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuFileClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileClipboard.Click
        Try
            If dockPanel.DocumentsCount > 0 Then
                If dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) Then
                    Dim frm_plan As unEdFrmPlan
                    frm_plan = CType(dockPanel.ActiveDocument, unEdFrmPlan)
                    Dim img As Image
                    img = frm_plan.GetImage()
                    If img IsNot Nothing Then
                        ' The clipboard is cleared only when an image was produced. A Nothing
                        ' image leaves the previous clipboard contents in place.
                        Clipboard.Clear()
                        Clipboard.SetImage(img)
                    End If
                ElseIf dockPanel.ActiveDocument.GetType Is GetType(unEdFrmLayout) Then
                    Dim img As Image
                    img = CType(dockPanel.ActiveDocument, unEdFrmLayout).GetImage()
                    If img IsNot Nothing Then
                        Clipboard.Clear()
                        Clipboard.SetImage(img)
                    End If
                ElseIf dockPanel.ActiveDocument.GetType Is GetType(unEdFrmTableEdit) Then
                    Dim frm_table As unEdFrmTableEdit
                    frm_table = CType(dockPanel.ActiveDocument, unEdFrmTableEdit)
                    ' Header text is always included in the copy. Passing True to SetDataObject
                    ' keeps the copied cells on the clipboard after the application exits.
                    frm_table.DataGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                    Clipboard.SetDataObject(frm_table.DataGrid.GetClipboardContent(), True)
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileClipboard_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Try
            ' Close raises FormClosing, so exiting from the menu still asks for confirmation.
            Close()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuFileExit_Click", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - EDIT"
    Private Sub mnuEditUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolUndo.Click, mnuEditUndo.Click
        ' Undo runs only when the history reports it is possible. Afterwards both undo and redo
        ' enablement are refreshed, because one step changes what can be undone and redone.
        If unEdHistory.CanUndo Then
            unEdHistory.Undo()
        End If

        'anables undo/redo menu
        Call RefreshUndoRedoMenuTool()
    End Sub
    Private Sub mnuEditRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRedo.Click, mnuEditRedo.Click
        If unEdHistory.CanRedo Then
            unEdHistory.Redo()
        End If

        'enables undo/redo menu
        Call RefreshUndoRedoMenuTool()
    End Sub
#End Region
#Region "MENU STRIP - VIEW"
    Private Sub mnuViewToolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewToolbar.Click
        ' The check state flips first and the visibility follows it, which keeps the menu check
        ' and the bar in step.
        mnuViewToolbar.Checked = Not mnuViewToolbar.Checked
        ToolStrip.Visible = mnuViewToolbar.Checked
    End Sub
    Private Sub mnuViewStatusBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewStatusBar.Click
        mnuViewStatusBar.Checked = Not mnuViewStatusBar.Checked
        StatusStrip.Visible = mnuViewStatusBar.Checked
    End Sub
#End Region
#Region "MENU STRIP - DATA"
    Private Sub miDataMultipleDataEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataMultipleDataEdit.Click
        Dim frm As unEdFrmMultiEdit

        Try
            ' The dialog opens only when at least one feature table is loaded in objTables. With
            ' none the command does nothing and gives no message.
            If objTables.Count > 0 Then
                frm = New unEdFrmMultiEdit
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataMultipleDataEdit_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataFieldCalculator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataFieldCalculator.Click
        Dim frm As unEdFrmFieldCalculator

        Try
            If objTables.Count > 0 Then
                'new form
                frm = New unEdFrmFieldCalculator

                ' The dialog is shown only if it reports that it could prepare itself. Otherwise
                ' it is disposed without being shown.
                If frm.SetAndPrepareDialogForDisplaying(True) Then
                    frm.ShowDialog()
                Else
                    frm.Dispose()
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataFillColumn_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataSQLSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataQueryAttrib.Click
        Dim frm As unEdFrmQueryAttrib

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmQueryAttrib
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataSQLSelect_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataQBESelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataQuerySpace.Click
        Dim frm As unEdFrmQuerySpace

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmQuerySpace
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataQBESelect_Click", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - TOOLS"
    Private Sub miToolsAdjustModelStructure_Click(sender As Object, e As EventArgs) Handles miToolsAdjustModelStructure.Click
        unEdHistory.IsReSetingHistory = True
        Try
            Dim ListOfFiles As List(Of String) = Nothing
            ' The file-type category and the flag pair match the pattern selection in
            ' LoadNewEmptyProject and the structure merge in OpenApplicationInfoProjectName.
            ListOfFiles = unEdSystemDialogues.ShowOpenFileDialogue(7, unEdLanguage.UpdateLanguageOfItem("dialogue.open_project_pattern"), False, True, "")
            ' This uses the same flag pair as the structure load in
            ' OpenApplicationInfoProjectName. The menu item is visible only for BRARAREX products.
            If ListOfFiles IsNot Nothing AndAlso ListOfFiles.Count = 1 Then
                ' Load template into database fields and tables
                Call unEdDataXML.LoadFeatureStructureFile(ListOfFiles(0), False, True)

                Call RefreshListOfData()

                If dockPanel.DocumentsCount > 0 Then
                    For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                        frm_plan.IsShown = True
                    Next
                End If

                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.structure_updated")
                ' StatusStrip.Refresh paints the new status at once, and the 100 ms sleep keeps it
                ' on screen before the next refresh and redraw.
                progress.Value = 0
                StatusStrip.Refresh()
                Threading.Thread.Sleep(100)

                ' The data list is refreshed a second time and all windows are redrawn after the
                ' status message has been painted.
                Call RefreshListOfData()
                Call PublicRedrawAll()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miToolsAdjustModelStructure_Click", exc, "", "unEd")
        Finally
            ' The history flag is lowered in Finally, so the flag cannot stay set after a failed
            ' structure merge.
            unEdHistory.IsReSetingHistory = False
        End Try
    End Sub
    Private Sub miDataSynchronizeAttributesDialogue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataSynchronizeAttributesDialogue.Click
        Dim frm As unEdFrmAttribSynch

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmAttribSynch

                ' Shown modeless with Me as owner, unlike most dialogs here, so the main window
                ' stays usable while it is open. It is disposed at once only when preparation
                ' fails.
                If frm.PrepareDialogueForDisplaying Then
                    frm.Show(Me)
                Else
                    frm.Dispose()
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataSynchronizeAttributesDialogue_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataSynchronizeAttributesFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataSynchronizeAttributesFile.Click
        Try
            If objTables.Count > 0 Then
                Cursor = Cursors.WaitCursor
                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.progress_attributes_synchronization_from_file")
                StatusStrip.Refresh()
                progress.Visible = True
                progress.Value = 0
                'select file
                Dim ListOfFiles As List(Of String) = Nothing
                ListOfFiles = unEdSystemDialogues.ShowOpenFileDialogue(8, unEdLanguage.UpdateLanguageOfItem("dialogue.open_attributes_synchronization"), False, True, "")
                ' load synchronization definition
                If ListOfFiles IsNot Nothing AndAlso ListOfFiles.Count = 1 Then
                    Dim cFI As System.IO.FileInfo
                    cFI = My.Computer.FileSystem.GetFileInfo(ListOfFiles(0))
                    ' DirectoryPath is set to the folder of the chosen file before
                    ' synchronisation. It is set even when the file is not XML and nothing else
                    ' runs.
                    unEdDeclare.ApplicationInfo.DirectoryPath = cFI.DirectoryName
                    ' Only .xml files, in any case, are processed. The refresh and redraw below
                    ' run in either case.
                    If String.Equals(cFI.Extension.ToUpper, ".XML") = True Then
                        Call unEdFeatures.AttributeSynchronizationByFile(ListOfFiles(0), Me)
                    End If
                End If

                Call RefreshListOfData()
                Call PublicRedrawAll()

                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataTransferToFeatureFile_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miToolsClearDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miToolsClearDatabase.Click
        Dim frm As Form

        Try
            ' The clearing only starts after the user confirms the localized warning.
            If MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("message.clear_database"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Cursor = Cursors.WaitCursor
                progress.Visible = True
                progress.Value = 0
                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.clearing_db")
                StatusStrip.Refresh()

                'close forms that could be open
                Dim lst As List(Of Form)
                lst = New List(Of Form)

                ' Forms are gathered first and closed in a second loop. Closing a form removes it
                ' from Application.OpenForms, and that collection must not change while it is
                ' being enumerated.
                For Each frm In Application.OpenForms
                    If frm.GetType Is GetType(unEdFrmPlan) OrElse frm.GetType Is GetType(unEdFrmLayout) OrElse frm.GetType Is GetType(unEdFrmTableEdit) Then
                        lst.Add(frm)
                    End If
                Next
                For i As Integer = 0 To lst.Count - 1
                    lst(i).Close()
                Next

                ' Refresh and DoEvents let the closed windows disappear and the status text paint
                ' before the blocking database clear.
                Me.Refresh()
                Application.DoEvents()

                ' Next the SQLite database is cleared, and OpenApplicationInfoProjectName reloads
                ' the project under the same name, which rebuilds tables, plan windows and the
                ' data list.
                Cursor = Cursors.WaitCursor
                'clear database
                Call unEdDataSQLite.ClearSQLiteDatabase()
                'metadata are not generated
                Call OpenApplicationInfoProjectName()

                Cursor = Cursors.Default
                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miToolsClearDatabase_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miToolsOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miToolsOptions.Click
        Dim frm As unEdFrmSettings

        Try
            'call properties dialog
            frm = New unEdFrmSettings
            ' ShowDialog(Me) makes the main window the owner of the settings dialog.
            frm.ShowDialog(Me)
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miToolsOptions_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miToolsLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miToolsLogin.Click
        Dim frm As unEdFrmLogin

        Try
            frm = New unEdFrmLogin
            ' Restrictions are applied again after the login dialog closes, whatever its result,
            ' so menu states follow any change made to bHaspKey, bEditMode or bAdmin.
            frm.ShowDialog()

            'apply access
            Call ApplyEditModeRestriction()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miToolsLogin_Click", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - GIS"
    Private Sub miDataAutomaticFeatureCreation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataAutomaticFeatureCreation.Click
        Dim frm As unEdFrmAutoFeature
        Try
            ' Needs loaded feature tables and at least one entry in objConRules. The same dialog
            ' class serves geocoding, chosen through WhatToDo.
            If objTables.Count > 0 AndAlso objConRules.Count > 0 Then
                frm = New unEdFrmAutoFeature

                'sets the kind of activity
                frm.WhatToDo = enumMainID.AutoFeatureCreation
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataAutomaticFeatureCreation_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataGeocoding_Click(sender As Object, e As EventArgs) Handles miDataGeocoding.Click
        Dim frm As unEdFrmAutoFeature
        Try
            If objTables.Count > 0 AndAlso objConRules.Count > 0 Then
                frm = New unEdFrmAutoFeature

                'sets the kind of activity
                frm.WhatToDo = enumMainID.Geocoding
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataGeocoding_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataLineFeatureEndPointAdjustment_Click(sender As Object, e As EventArgs) Handles miDataLineFeatureEndPointAdjustment.Click
        Try
            If objTables.Count > 0 AndAlso objConRules.Count > 0 Then
                Dim objTables_e As Dictionary(Of String, clsFeatureTable).Enumerator

                Cursor = Cursors.WaitCursor
                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.progress_line_feature_end_point_adjustment")
                StatusStrip.Refresh()
                progress.Visible = True
                progress.Value = 0

                ' Redrawing is stopped for the whole loop, so PublicRedrawAll does nothing while
                ' the tables are adjusted. The flag is switched back after the loop.
                bGlobalStopRedrawing = True
                objTables_e = objTables.GetEnumerator

                Do While objTables_e.MoveNext
                    ' Only system feature tables of Edge type are adjusted. The bar is reset to 0
                    ' and set to 100 for each table, so it shows per-table progress, not overall
                    ' progress.
                    If IsSystemFeatureTable(objTables_e.Current.Key) AndAlso objTables_e.Current.Value.FeatureType = enumFeatureType.Edge Then
                        'Progress bar displaying
                        progress.Value = 0
                        'ANOTHER CALCULATION
                        Call LineFeatureEndPointAdjustmentByConnectedPointFeature(objTables_e.Current.Value, Me, False)
                        'Progress bar displaying
                        progress.Value = 100
                    End If
                Loop
                ' The Dictionary enumerator is a structure that is disposed explicitly once the
                ' loop ends.
                objTables_e.Dispose()

                bGlobalStopRedrawing = False

                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataLineFeatureEndPointAdjustment_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataDuplicity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataDuplicity.Click
        Dim frm As unEdFrmDuplicity

        ' This handler has no Try block, so an exception from the dialog is not passed to
        ' GlobalWriteError here.
        If objTables.Count > 0 Then
            frm = New unEdFrmDuplicity
            frm.ShowDialog()
        End If
    End Sub
    Private Sub miDataJoinTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataJoinTables.Click
        Dim frm As unEdFrmJoin

        If objTables.Count > 0 Then
            frm = New unEdFrmJoin
            frm.ShowDialog()
        End If
    End Sub
    Private Sub miDataCoorTransform_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataCoorTransform.Click
        Dim frm As unEdFrmCoorTransform
        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmCoorTransform
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataCoorTransform_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataCreateObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataCreateObjects.Click
        Dim frm As unEdFrmCreateFeatureShape
        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmCreateFeatureShape
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataCreateObjects_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataDiagrams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataDiagrams.Click
        Dim frm As unEdFrmDiagrams
        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmDiagrams
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataDiagrams_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataTopologyOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataTopologyOverlay.Click
        Dim frm As unEdFrmTopologyOverlay

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmTopologyOverlay
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataTopologyOverlay_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataAggregation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataAggregation.Click
        Dim frm As unEdFrmDataAggregation

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmDataAggregation
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataAggregation_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataZonalStatistic_Click(sender As Object, e As EventArgs) Handles miDataZonalStatistic.Click
        Dim frm As unEdFrmZonalStatistic

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmZonalStatistic
                frm.ShowDialog()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataZonalStatistic_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataTransferToFeatureDialogue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataTransferToFeatureDialogue.Click
        Dim frm As unEdFrmDataToFeature

        Try
            If objTables.Count > 0 Then
                frm = New unEdFrmDataToFeature

                ' Same pattern as the attribute-synchronisation dialog: the form is shown modeless
                ' with this form as owner, and disposed at once when it cannot prepare itself.
                If frm.PrepareDialogForDisplaying Then
                    frm.Show(Me)
                Else
                    frm.Dispose()
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataTransferToFeatureDialogue_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataTransferToFeatureFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataTransferToFeatureFile.Click
        Try
            If objTables.Count > 0 Then
                Cursor = Cursors.WaitCursor
                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.progress_data_transfer_from_file")
                StatusStrip.Refresh()
                progress.Visible = True
                progress.Value = 0
                'select file
                Dim ListOfFiles As List(Of String) = Nothing
                ListOfFiles = unEdSystemDialogues.ShowOpenFileDialogue(6, unEdLanguage.UpdateLanguageOfItem("dialogue.open_data_transfer"), False, True, "")
                ' load template into database fields and tables
                If ListOfFiles IsNot Nothing AndAlso ListOfFiles.Count = 1 Then
                    Dim cFI As System.IO.FileInfo
                    cFI = My.Computer.FileSystem.GetFileInfo(ListOfFiles(0))
                    ' As in the file-based attribute synchronisation, the chosen file's folder
                    ' becomes DirectoryPath, and only an .xml file is processed.
                    unEdDeclare.ApplicationInfo.DirectoryPath = cFI.DirectoryName
                    If String.Equals(cFI.Extension.ToUpper, ".XML") = True Then
                        Call unEdFeatures.DataTransferByFile(ListOfFiles(0), Me)
                    End If
                End If

                Call RefreshListOfData()
                Call PublicRedrawAll()

                'write in status bar
                status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                progress.Visible = False
                progress.Value = 0
                Cursor = Cursors.Default
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataTransferToFeatureFile_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub miDataTransferToGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDataTransferToGrid.Click
        Dim frm As unEdFrmList
        Dim grid_table, description_table As String

        Try
            If objTables.Count > 0 Then
                grid_table = ""
                description_table = ""
                'Screen
                frm = New unEdFrmList
                'selects table for source of polygons
                frm.Text = unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.select_map_sheet_source_table")
                ' One list form is reused for two questions: first a feature table for the cell
                ' shapes, then an annotation table for the cell labels.
                frm.ListAllFeatureTables(False)
                frm.ShowDialog()
                ' A cancelled or empty first choice leaves grid_table empty, so no grid is built,
                ' though the second question is still asked.
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                    If frm.lstList.SelectedIndex > -1 Then
                        grid_table = CType(frm.lstList.SelectedItem, String)
                    End If
                End If
                'selects table for source of descriptions
                frm.Text = unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.select_map_sheet_description_table")
                frm.ListAllAnnotationTables()
                frm.ShowDialog()
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                    If frm.lstList.SelectedIndex > -1 Then
                        description_table = CType(frm.lstList.SelectedItem, String)
                    End If
                End If
                'Call fucntion
                If grid_table.Length > 0 Then
                    ' The description table is optional. An empty name skips labelling inside
                    ' CreateLayoutGridFromTables.
                    Call CreateLayoutGridFromTables(grid_table, description_table)
                    Call RefreshListOfData()
                End If

                frm.Close()
                frm.Dispose()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:miDataTransferToGrid_Click", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - WINDOWS"
    Private Sub mnuWin_Click(sender As Object, e As EventArgs) Handles mnuWin.Click
        Try
            ' Copy and Rename are checked again each time the Windows menu is clicked. They are
            ' enabled only while the active document is a plan window.
            mnuWinCopyPlan.Enabled = False
            mnuWinRenamePlan.Enabled = False
            If dockPanel.DocumentsCount > 0 AndAlso dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) Then
                mnuWinCopyPlan.Enabled = True
                mnuWinRenamePlan.Enabled = True
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuWin_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuWinNewPlan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWinNewPlan.Click, toolNewPlan.Click
        Try
            ' With no argument the new window gets a fresh, uncopied plan.
            Call CreateNewPlanWindow()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuWinNewPlan_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuWinCopyPlan_Click(sender As Object, e As EventArgs) Handles mnuWinCopyPlan.Click
        Try
            If dockPanel.DocumentsCount > 0 AndAlso dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) Then
                Dim frm_active As unEdFrmPlan
                frm_active = CType(dockPanel.ActiveDocument, unEdFrmPlan)
                ' The copy starts from the stored unEdPlan that objPlans holds under the active
                ' window's PlanName.
                Call CreateNewPlanWindow(frm_active.PlanName)
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuWinCopyPlan_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuWinRenamePlan_Click(sender As Object, e As EventArgs) Handles mnuWinRenamePlan.Click
        Try
            If dockPanel.DocumentsCount > 0 AndAlso dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) Then
                Dim frm_active As unEdFrmPlan
                frm_active = CType(dockPanel.ActiveDocument, unEdFrmPlan)


                Dim oldPlanName As String
                oldPlanName = frm_active.PlanName
                Dim newPlanName As String
                ' InputBox returns an empty string on cancel, and the IsNullOrEmpty test treats
                ' that as no change.
                newPlanName = InputBox("Zadejte nový název okna", "Změna názvu", oldPlanName)
                Dim renamed As Boolean = False
                If Not String.IsNullOrEmpty(newPlanName) Then
                    ' A name already in objPlans is refused. That includes the unchanged old name,
                    ' so confirming without editing shows the error.
                    If objPlans.ContainsKey(newPlanName) Then
                        MessageBox.Show(String.Format("Název '{0}' již existuje", newPlanName), "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        If objPlans.ContainsKey(oldPlanName) Then
                            Dim plan As unEdPlan
                            plan = objPlans(oldPlanName)
                            ' Dictionary keys cannot be renamed, so the plan is removed, given the
                            ' new Name and added again under it. The window's PlanName is set to
                            ' the same string so later lookups by PlanName still find it.
                            objPlans.Remove(oldPlanName)
                            plan.Name = newPlanName
                            objPlans.Add(plan.Name, plan)
                            frm_active.PlanName = plan.Name
                            renamed = True
                            Call RefreshListOfData()
                        End If
                    End If
                End If

                ' Promotion into related layouts
                If renamed AndAlso objReportLayouts IsNot Nothing AndAlso objReportLayouts.Count > 0 Then
                    Dim layoutObject As unEdLayoutObject
                    layoutObject = Nothing
                    ' Layouts refer to plans by name, so every plan-type layout object with the
                    ' old name is renamed. Each object is written back by index, which keeps the
                    ' change even when the list item is a value type.
                    For Each key_value In objReportLayouts
                        If key_value.Value.ListOfLayoutObjects IsNot Nothing AndAlso key_value.Value.ListOfLayoutObjects.Count > 0 Then
                            For i As Integer = 0 To key_value.Value.ListOfLayoutObjects.Count - 1
                                layoutObject = key_value.Value.ListOfLayoutObjects.Item(i)
                                If layoutObject.Type = enumLayoutObjectType.Plan AndAlso String.Equals(layoutObject.ObjName, oldPlanName) Then
                                    layoutObject.ObjName = newPlanName
                                    key_value.Value.ListOfLayoutObjects.Item(i) = layoutObject
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuWinRenamePlan_Click", exc, "", "unEd")
        End Try
    End Sub

#End Region
#Region "MENU STRIP - HELP"
    Private Sub mnuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpContents.Click
        Dim names As List(Of String)

        Try
            names = New List(Of String)
            ' The .chm file comes first in the list. The .pdf opens only when no .chm exists, and
            ' with neither file nothing happens. Process.Start opens the file with its associated
            ' program.
            names.Add(Path.Combine(My.Application.Info.DirectoryPath, "unEd_Help.chm"))
            names.Add(Path.Combine(My.Application.Info.DirectoryPath, "unEd_Help.pdf"))
            For i As Integer = 0 To names.Count - 1
                If My.Computer.FileSystem.FileExists(names(i)) Then
                    Process.Start(names(i))
                    Exit For
                End If
            Next
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpContents_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuHelpUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpUpdate.Click
        Try
            If MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("message.update_s1") & vbNewLine & unEdLanguage.UpdateLanguageOfItem("message.update_s2") & vbNewLine & unEdLanguage.UpdateLanguageOfItem("message.update_s3"), unEdLanguage.UpdateLanguageOfItem("message.update"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Dim id As String
                ' The updater must be in the application folder. Its command line gets an argument
                ' chosen by product name, or no argument when none of the four substrings matches.
                id = My.Application.Info.DirectoryPath & "\update.exe"
                If Not My.Computer.FileSystem.FileExists(id) Then
                    MessageBox.Show("update_file_not_found", unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                        id = id & " uned_obvebex4"
                    ElseIf ApplicationInfo.ProductName.ToUpper.Contains("DESIRE") Then
                        id = id & " uned_desire"
                    ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PAVOUK") Then
                        id = id & " uned_pavouk"
                    ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                        id = id & " uned_patok"
                    End If

                    ' After the updater starts, Close runs the usual FormClosing confirmation, so
                    ' the user can still keep the editor open.
                    Shell(id, AppWinStyle.NormalFocus)
                    Me.Close()
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpUpdate_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuHelpLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpLanguage.Click
        Dim frm As unEdFrmList
        Try

            'Screen
            frm = New unEdFrmList
            frm.Text = unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.select_language")
            frm.ListAllLanguageFiles()
            frm.ShowDialog()

            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                If frm.lstList.SelectedIndex > -1 Then
                    ' Nothing changes when the selected entry equals the current language.
                    ' string_list is read at the list's selected index, so it holds the value
                    ' behind each visible entry.
                    If Not String.Equals(ApplicationInfo.Language, frm.string_list(frm.lstList.SelectedIndex)) Then
                        'set new language
                        ApplicationInfo.Language = frm.string_list(frm.lstList.SelectedIndex)
                        'clear language dictionary
                        If unEdDeclare.LanguageDictionary IsNot Nothing Then
                            ' The dictionary is emptied before LoadLanguageFile, so the new file
                            ' starts from an empty dictionary.
                            unEdDeclare.LanguageDictionary.Clear()
                        End If
                        'load new language file into dictionary and change language of forms, tables, features and reports
                        Call unEdLanguage.LoadLanguageFile()

                        'keep menu items horrizontal positions
                        Dim pos_index As Integer

                        ' The main form is translated first, then the title is rebuilt with or
                        ' without the project name, and then the ready text is set.
                        Call unEdLanguage.UpdateLanguageOfForm(Me, True)

                        If ApplicationInfo.ProjectName.Length > 0 Then
                            Text = String.Format("{0} ({1}) : {2}", ApplicationInfo.ProductName, ApplicationInfo.Version, ApplicationInfo.ProjectName)
                        Else
                            Text = String.Format("{0} ({1})", ApplicationInfo.ProductName, ApplicationInfo.Version)
                        End If
                        status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")

                        ' Tool strips are laid out again from Left 0 with 1-pixel gaps, because
                        ' their widths can change with the new captions. Widths of 120 and 90 give
                        ' Left values of 0 and 121.
                        pos_index = 0
                        For i As Integer = 0 To PanelForToolStrips.Controls.Count - 1
                            PanelForToolStrips.Controls(i).Left = pos_index
                            pos_index = pos_index + (PanelForToolStrips.Controls(i).Width + 1)
                        Next

                        'update forms
                        If dockPanel.Contents.Count > 0 Then
                            ' Each docked content whose exact type is one of seven window classes
                            ' refreshes its own texts. Other contents are left as they are.
                            For i As Integer = 0 To dockPanel.Contents.Count - 1
                                If dockPanel.Contents(i).GetType Is GetType(unEdFrmDataset) Then
                                    CType(dockPanel.Contents(i), unEdFrmDataset).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmErrorLog) Then
                                    CType(dockPanel.Contents(i), unEdFrmErrorLog).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmLayout) Then
                                    CType(dockPanel.Contents(i), unEdFrmLayout).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmPlan) Then
                                    CType(dockPanel.Contents(i), unEdFrmPlan).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmProperties) Then
                                    CType(dockPanel.Contents(i), unEdFrmProperties).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmSheet) Then
                                    CType(dockPanel.Contents(i), unEdFrmSheet).UpdateFullFormLanguage()
                                ElseIf dockPanel.Contents(i).GetType Is GetType(unEdFrmTableEdit) Then
                                    CType(dockPanel.Contents(i), unEdFrmTableEdit).UpdateFullFormLanguage()
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' The list form is closed and disposed whether or not a new language was chosen.
            frm.Close()
            frm.Dispose()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpLanguage_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuHelpLicence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpLicence.Click
        Dim frm As unEdFrmGridEdit

        Try

            'new form
            frm = New unEdFrmGridEdit
            ' The same grid-edit form serves the licence and system-information commands. The
            ' first FillPropertyGrid argument chooses the content.
            frm.FillPropertyGrid(1, Nothing, Nothing)
            frm.ShowDialog()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpLicence_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuHelpSystemInfo_Click(sender As Object, e As EventArgs) Handles mnuHelpSystemInfo.Click
        Dim frm As unEdFrmGridEdit

        Try

            'new form
            frm = New unEdFrmGridEdit
            frm.FillPropertyGrid(7, Nothing, Nothing)
            frm.ShowDialog()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpSystemInfo_Click", exc, "", "unEd")
        End Try
    End Sub
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim frm As unEdFrmAboutBox

        Try
            'new form
            frm = New unEdFrmAboutBox
            frm.ShowDialog()
            ' The about box is disposed right after the modal call returns.
            frm.Dispose()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:mnuHelpAbout_Click", exc, "", "unEd")
        End Try
    End Sub
#End Region
#Region "MENU STRIP - ADMIN"
    Private Sub miAdminUndelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAdminUndelete.Click
        ' The admin commands pass this form to unEdAdmin so the work there can use the main
        ' window.
        Call unEdAdmin.UndeleteFeatures(Me)
    End Sub
    Private Sub miAdminComputerInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAdminComputerInfo.Click
        Call unEdAdmin.ComputerInfo(Me)
    End Sub
    Private Sub miAdminRenameTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAdminRenameTarget.Click
        Call unEdAdmin.RenameStructuresInTargetProject(Me)
    End Sub
    Private Sub miAdminBOBOExportAllTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAdminBOBOExportAllTS.Click
        Dim plugin As IPlugin
        ' The plugin is found in ListOfPlugins by its exact assembly name. If it is not loaded,
        ' the command does nothing.
        plugin = ListOfPlugins.Find(Function(item) item.AssemblyName.Equals("sellaTia.BOBO.dll"))
        If plugin IsNot Nothing Then
            ' ExportAllTS receives the current ApplicationInfo.DirectoryPath, which the file-based
            ' synchronisation and transfer commands set to the folder of the last chosen file.
            plugin.RunFunction("ExportAllTS", New Object() {unEdDeclare.ApplicationInfo.DirectoryPath})
        End If
    End Sub
#End Region
#Region "PUBLIC SUBS"
    Public Sub RefreshListOfData()
        Try
            ' Only the first dataset explorer found is refreshed. With none in the panel, as
            ' before ShowProjectExplorerAndPropertiesDockedForms has run, nothing happens.
            For Each objDock In dockPanel.Contents
                If objDock.GetType Is GetType(unEdFrmDataset) Then
                    'Load table
                    CType(objDock, unEdFrmDataset).RefreshListOfData()
                    Exit For
                End If
            Next
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:RefreshListOfData", exc, "", "unEd")
        End Try
    End Sub
    Public Sub OpenApplicationInfoProjectName()
        Dim success As Boolean
        Dim ext As String
        Dim xml_pattern_path As String
        Dim objTables_e As Dictionary(Of String, clsFeatureTable).Enumerator
        'indicates if command "delete" should be stored in Undo/Redo Stack
        unEdHistory.IsReSetingHistory = True

        Try
            ' success records whether a loader ran. It stays False for an empty name, a missing
            ' file or an unknown extension, and in those cases an empty project is loaded instead.
            success = False
            If ApplicationInfo.ProjectName IsNot Nothing AndAlso ApplicationInfo.ProjectName.Length > 0 Then
                If My.Computer.FileSystem.FileExists(ApplicationInfo.ProjectName) Then
                    ext = My.Computer.FileSystem.GetFileInfo(ApplicationInfo.ProjectName).Extension.ToUpper
                    ' The loader is chosen by upper-cased extension: .MDB through ADO, .XML as a
                    ' structure file with flags True and False, and .H4DB or .DB through SQLite.
                    ' For example, project.db goes to LoadSQLiteDataFile.
                    If String.Equals(ext, ".MDB") Then
                        'start loading data
                        Call unEdDataADO.LoadDataAdoFile(ApplicationInfo.ProjectName)
                        success = True
                    ElseIf String.Equals(ext, ".XML") Then
                        'start loading data
                        Call unEdDataXML.LoadFeatureStructureFile(ApplicationInfo.ProjectName, True, False)
                        success = True
                    ElseIf String.Equals(ext, String.Format(".{0}", "h4db").ToUpper) OrElse String.Equals(ext, ".DB") Then
                        'start loading data
                        Call unEdDataSQLite.LoadSQLiteDataFile(ApplicationInfo.ProjectName)
                        success = True
                    End If

                    'check project structure for OBVEBEX
                    If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") OrElse _
                        ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then

                        'load pattern of brararex project, if not exists
                        xml_pattern_path = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "{0}")

                        ' For BRARAREX and PATOK the product's structure XML is loaded on top of
                        ' every existing file, even one whose extension loaded nothing. Subtype
                        ' styles of system tables are refreshed afterwards.
                        If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                            ' The path template ends in {0}, and Format fills in the product's
                            ' structure file name. The outer test admits only these two product
                            ' substrings, so one branch always fills it.
                            xml_pattern_path = String.Format(xml_pattern_path, "brararex_structure.xml")
                        ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                            xml_pattern_path = String.Format(xml_pattern_path, "patok_structure.xml")
                        End If
                        Call unEdDataXML.LoadFeatureStructureFile(xml_pattern_path, False, True)

                        'loading of system feature tables and default style of its types
                        If objTables.Count > 0 Then
                            objTables_e = objTables.GetEnumerator

                            Do While objTables_e.MoveNext
                                ' Only system feature tables get their subtype styles refreshed,
                                ' and only after the structure file has been merged in.
                                If IsSystemFeatureTable(objTables_e.Current.Key) Then
                                    Call objTables(objTables_e.Current.Key).RefreshSubTypeStyles()
                                End If
                            Loop
                            objTables_e.Dispose()
                        End If
                    End If
                    'global refresh of inner connection list that is used for graph topology search and lookup of neighbourhood source tables for theyr conceptual tables
                    Call unEdFeatures.GlobalRefreshOfInnerConnectedFeaturesList_StatusQuo(Me)
                Else
                    ' A name that points to no existing file is cleared, so the title shows an
                    ' empty name and the fallback below builds a new project.
                    ApplicationInfo.ProjectName = ""
                End If
            End If

            ' from_menu False: no forms are closed, the explorer windows are not rebuilt and the
            ' property grid is not connected again. Only global project objects are reset and a
            ' template is loaded.
            If Not success Then
                'LOAD NEW PROJECT
                Call LoadNewEmptyProject(False)
            End If

            ' The data list is refreshed before OpenReferenceFiles and again afterwards, so tables
            ' loaded by the reference dialog also appear.
            Call RefreshListOfData()

            If dockPanel.DocumentsCount > 0 Then
                For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                    frm_plan.IsShown = True
                Next
            End If

            'Open reference tables if TRUE
            Call OpenReferenceFiles()

            'write in status bar
            status.Text = unEdLanguage.UpdateLanguageOfItem("status.data_loaded")
            progress.Value = 0
            StatusStrip.Refresh()
            ' The status message is painted and kept on screen for 100 ms before the final refresh
            ' and redraw.
            Threading.Thread.Sleep(100)

            Call RefreshListOfData()
            Call PublicRedrawAll()

        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:OpenApplicationInfoProjectName", exc, "", "unEd")
        Finally
            ' Finally always rebuilds the title and lowers the history flag, so neither is left
            ' stale after a failed load.
            Text = String.Format("{0} ({1}) : {2}", ApplicationInfo.ProductName, ApplicationInfo.Version, ApplicationInfo.ProjectName)
            unEdHistory.IsReSetingHistory = False
        End Try
    End Sub
    Public Sub OpenReferenceFiles()
        Dim frm As unEdFrmReferenceFiles

        Try
            ' Runs only when boolReferenceFilesAfterLoading in unEdDataADO is set. The dialog is
            ' TopMost and owned by this form, and tables are loaded only after OK.
            If unEdDataADO.boolReferenceFilesAfterLoading Then
                'load reference files
                frm = New unEdFrmReferenceFiles
                frm.TopMost = True
                If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso frm IsNot Nothing Then
                    frm.LoadReferenceTables()

                    frm.Close()
                    frm.Dispose()
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:OpenReferenceFiles", exc, "", "unEd")
        End Try
    End Sub
    Public Sub LoadNewEmptyProject(Optional ByVal from_menu As Boolean = True)
        ' Resets global project objects and loads a structure template into them. The name is
        ' first set to the localized "new" label. When an XML template loads, the name is cleared
        ' to empty, so a later Save goes through Save As. With from_menu True (the default, used
        ' by New Project) open forms are closed, and the docked windows are rebuilt before the
        ' template loads, so the RefreshListOfData at the end finds the new dataset window.
        Try
            'Set info name of project to "new"
            ApplicationInfo.ProjectName = unEdLanguage.UpdateLanguageOfItem("status.new")
            'set all global variables to nothing
            Call unEdMain.NullProjectObjects()
            'close opened forms
            If from_menu Then
                Call unEdMain.CloseAllForms()
            End If

            'create empty project
            Dim templatePath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "empty_structure.xml")

            ' BRARAREX and PATOK always use their own structure file. Other products ask, and on
            ' No or a cancelled dialog empty_structure.xml is used.
            If ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                templatePath = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "brararex_structure.xml")
            ElseIf ApplicationInfo.ProductName.ToUpper.Contains("PATOK") Then
                templatePath = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "patok_structure.xml")
            Else
                'ask whether the new project should use a pattern
                If MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.new_project_using_pattern"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim ListOfFiles As List(Of String) = Nothing
                    ListOfFiles = unEdSystemDialogues.ShowOpenFileDialogue(7, unEdLanguage.UpdateLanguageOfItem("dialogue.open_project_pattern"), False, True, "")
                    If ListOfFiles IsNot Nothing AndAlso ListOfFiles.Count = 1 Then
                        templatePath = ListOfFiles(0)
                    End If
                End If
            End If

            If from_menu Then
                Call ShowProjectExplorerAndPropertiesDockedForms()
                'connects propertygrid control with its special class
                Call ConnectPropertyGrid()
            End If

            ' Only an .xml template is loaded. A non-XML file picked in the dialog loads nothing,
            ' and the project name stays the "new" label.
            If templatePath.Length > 0 AndAlso String.Equals(My.Computer.FileSystem.GetFileInfo(templatePath).Extension.ToUpper, ".XML") Then
                'loads the project template
                Call unEdDataXML.LoadFeatureStructureFile(templatePath, True, False)
                ApplicationInfo.ProjectName = ""
            End If

            If from_menu Then
                Call RefreshListOfData()
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:LoadNewEmptyProject", exc, "", "unEd")
        End Try
    End Sub
    Public Sub ApplyEditModeRestriction()
        Dim found As Boolean
        Dim mnd As ToolStripMenuItem

        Try
            ' Without the key flag, edit mode is forced off. Admin then sets both to True.
            ' Example: key False and admin True end with key, edit mode and admin all True.
            If Not bHaspKey Then
                bEditMode = False
            End If

            If bAdmin Then
                bHaspKey = bAdmin
                bEditMode = bAdmin
            End If

            ' Saving needs edit mode. Printing, clipboard and login need only the key, and
            ' clearing the database needs both.
            toolSave.Enabled = bEditMode

            mnuFileSave.Enabled = bEditMode
            mnuFileSaveAs.Enabled = bEditMode
            mnuFilePrint.Enabled = bHaspKey
            mnuFileClipboard.Enabled = bHaspKey
            miToolsLogin.Enabled = bHaspKey
            miToolsClearDatabase.Enabled = bHaspKey AndAlso bEditMode
            ' Model-structure adjustment is visible for one product name, matched without regard
            ' to case. The product-name test below is case-sensitive and hides the admin menu even
            ' for admins.
            miToolsAdjustModelStructure.Visible = ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX")

            If unEdDeclare.ApplicationInfo.ProductName.Contains("TV09 ZALBETOR") Then
                mnuAdmin.Visible = False
            Else
                mnuAdmin.Visible = bAdmin
            End If

            'hide levels and options defined by user
            found = False
            ' Each name in HiddenMenuList is searched by control Name through up to three menu
            ' levels. found is reset for each name, and the top-level loop stops at the first top
            ' menu that held a match. Only ToolStripMenuItem entries are searched, so separators
            ' and other item types are skipped.
            If HiddenMenuList.Count > 0 Then
                For i As Integer = 0 To HiddenMenuList.Count - 1
                    found = False
                    'searching forst level in main menu
                    For Each mnd In MenuStrip.Items.OfType(Of ToolStripMenuItem)()
                        If mnd IsNot Nothing Then
                            If String.Equals(mnd.Name, HiddenMenuList(i)) Then
                                mnd.Visible = False
                                found = True
                            End If
                            'searching second level in main menu
                            If Not found Then
                                For Each mnd2 As ToolStripMenuItem In mnd.DropDownItems.OfType(Of ToolStripMenuItem)()
                                    If String.Equals(mnd2.Name, HiddenMenuList(i)) Then
                                        mnd2.Visible = False
                                        found = True
                                    End If
                                    'searching thirt level in main menu
                                    If Not found Then
                                        For Each mnd3 As ToolStripMenuItem In mnd2.DropDownItems.OfType(Of ToolStripMenuItem)()
                                            If String.Equals(mnd3.Name, HiddenMenuList(i)) Then
                                                mnd3.Visible = False
                                                found = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                        If found Then
                            Exit For
                        End If
                    Next
                Next
            End If

            'sets undo/redo tool
            Call RefreshUndoRedoMenuTool()
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:ApplyEditModeRestriction", exc, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Public method for Redraw all windows. Use it only if bGlobalStopReDrawing = false
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PublicRedrawAll(Optional ByVal DemandedScale As Integer = 0, Optional ByVal hDc As Drawing.Graphics = Nothing)
        Try
            ' With bGlobalStopRedrawing set, the call does nothing and no redraw is queued for
            ' later. Plan windows receive the scale and Graphics arguments unchanged (defaults 0
            ' and Nothing). Layouts always redraw with True.
            If Not bGlobalStopRedrawing Then
                If dockPanel.DocumentsCount > 0 Then
                    For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                        frm_plan.PublicRedrawAll(DemandedScale, hDc)
                    Next
                    For Each frm_layout As unEdFrmLayout In dockPanel.Documents.OfType(Of unEdFrmLayout)()
                        frm_layout.Redraw(True)
                    Next
                End If
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:PublicRedrawAll", exc, "", "unEd")
        End Try
    End Sub
    Public Sub PublicSetJustEditedObject(table_name As String, object_index As Integer, Optional ByVal IsJustEdited As Boolean = False)
        Try
            If dockPanel.DocumentsCount > 0 Then
                ' Every plan window receives the same table name and object index, not only the
                ' active window.
                For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                    frm_plan.PublicSetJustEditedObject(table_name, object_index, IsJustEdited)
                Next
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:PublicRedrawAll", exc, "", "unEd")
        End Try
    End Sub
    Public Sub SetZoomRect(ByVal rect As Rectangle)
        If dockPanel.DocumentsCount > 0 Then
            ' Every plan window gets the same rectangle, not only the active one.
            For Each frm_plan As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                frm_plan.SetZoomRect(rect)
            Next
        End If
    End Sub
    Public Overloads Sub CreateNewPlanWindow(Optional ByVal PlanNameToCopy As String = "")
        Dim lib_plan As unEdPlan
        Dim frm_child As unEdFrmPlan

        'Creates plan
        lib_plan = New unEdPlan
        If PlanNameToCopy.Length > 0 Then
            ' The copy source must exist in objPlans under PlanNameToCopy, because the indexer is
            ' read without a ContainsKey test.
            lib_plan.Copy(objPlans(PlanNameToCopy))
        End If

        frm_child = GetNewPlanWindow()
        'set plan name - select based on last opened window
        If frm_child IsNot Nothing Then
            ' This first PlanName is the new plan's default or copied name. It is replaced by the
            ' final key further down.
            frm_child.PlanName = lib_plan.Name
        End If

        'create new plan - primary controling in the library definitions
        If objPlans.ContainsKey(frm_child.Text) Then
            ' If a plan already uses the window title, a 14-digit yyyyMMddHHmmss timestamp is
            ' appended after a space. The result becomes both the plan's Name and its key in
            ' objPlans.
            frm_child.Text = String.Format("{0} {1}", frm_child.Text, Now.ToString("yyyyMMddHHmmss"))
        End If

        lib_plan.Name = frm_child.Text
        objPlans.Add(lib_plan.Name, lib_plan)
        'set plan name - secondary controling in local variables of the form
        frm_child.PlanName = lib_plan.Name
        frm_child.IsShown = True

    End Sub
    Public Function GetNewPlanWindow() As unEdFrmPlan
        Dim frm_active As unEdFrmPlan

        Call NewPlanWindow()

        ' Relies on the window just shown becoming the active document. If the active document is
        ' not a plan window, Nothing is returned.
        If dockPanel.DocumentsCount > 0 AndAlso dockPanel.ActiveDocument.GetType Is GetType(unEdFrmPlan) Then
            frm_active = CType(dockPanel.ActiveDocument, unEdFrmPlan)
        Else
            frm_active = Nothing
        End If

        Return frm_active
    End Function
    Private Sub NewPlanWindow()
        Dim frm_active As unEdFrmPlan
        Try
            frm_active = CType(ShowFreeDockedForm("unEdFrmPlan"), unEdFrmPlan)

            Dim max_ind As Integer
            ' The number in the title is one plus the count of plan documents after the new window
            ' is shown. If the panel then lists two plan documents, the format receives 3.
            max_ind = 1
            If dockPanel.DocumentsCount > 0 Then
                For Each frm As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                    max_ind = max_ind + 1
                Next
            End If

            frm_active.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.map"), max_ind)
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:NewPlanWindow", exc, "", "unEd")
        End Try
    End Sub
    Public Function GetNewLayoutWindow() As unEdFrmLayout
        NewLayoutWindow()

        ' As with plans, the newly shown layout is returned only if it has become the active
        ' document.
        If dockPanel.DocumentsCount > 0 AndAlso dockPanel.ActiveDocument.GetType Is GetType(unEdFrmLayout) Then
            Return CType(dockPanel.ActiveDocument, unEdFrmLayout)
        Else
            Return Nothing
        End If
    End Function
    Private Sub NewLayoutWindow()
        Dim frm_active As unEdFrmLayout
        Try
            frm_active = CType(ShowFreeDockedForm("unEdFrmLayout"), unEdFrmLayout)

            Dim max_ind As Integer
            max_ind = 1
            If dockPanel.DocumentsCount > 0 Then
                For Each frm As unEdFrmPlan In dockPanel.Documents.OfType(Of unEdFrmPlan)()
                    max_ind = max_ind + 1
                Next
            End If

            frm_active.Text = String.Format(unEdLanguage.UpdateLanguageOfItem("unEdMDIForm.print_layout"), max_ind)
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:NewLayoutWindow", exc, "", "unEd")
        End Try
    End Sub
    Public Function ShowFreeDockedForm(ByVal form_name As String) As DockContent
        Dim frm_drop As DockContent = Nothing
        Try
            ' Layout is suspended while the window is created and shown, and resumed in Finally
            ' even after an error. An unknown form_name makes GetNewMDIChildWindow return Nothing,
            ' Show then fails, the error is logged and Nothing is returned.
            dockPanel.SuspendLayout(True)
            frm_drop = GetNewMDIChildWindow(form_name)
            frm_drop.Show(dockPanel)
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:ShowFreeDockedForm", exc, "", "unEd")
        Finally
            dockPanel.ResumeLayout(True, True)
        End Try

        Return frm_drop
    End Function
    Private Sub ShowProjectExplorerAndPropertiesDockedForms()
        Dim frm_properties As DockContent
        Dim frm_data As DockContent
        Dim frm_drop As DockContent

        Try
            dockPanel.SuspendLayout(True)

            frm_properties = GetNewMDIChildWindow("unEdFrmProperties")
            ' The properties window is shown first and docked left, so that its Pane exists before
            ' the dataset window is attached.
            frm_properties.Show(dockPanel)

            frm_data = GetNewMDIChildWindow("unEdFrmDataset")
            frm_data.Show(dockPanel)

            'First the puzzle will open himself and after then the cut of the puzzle will pasted
            frm_properties.DockState = DockState.DockLeft
            ' The dataset window joins the properties pane as a tab at index 0 through
            ' DockStyle.Fill, which gives one left-side pane holding both.
            frm_data.DockTo(frm_properties.Pane, DockStyle.Fill, 0)

            'Prohibits docking controls to the window
            frm_properties.AllowDrop = False
            ' Neither window accepts drops or can be re-docked by the user, which keeps the left
            ' pane fixed.
            frm_properties.AllowEndUserDocking = False
            frm_data.AllowDrop = False
            frm_data.AllowEndUserDocking = False

            'Error log
            frm_drop = GetNewMDIChildWindow("unEdFrmErrorLog")
            frm_drop.Show(dockPanel)
            ' The error log starts auto-hidden on the bottom edge and is also locked against drops
            ' and re-docking.
            frm_drop.DockState = DockState.DockBottomAutoHide
            'Prohibits docking controls to the window
            frm_drop.AllowDrop = False
            frm_drop.AllowEndUserDocking = False

        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:ShowProjectExplorerAndPropertiesDockedForms", exc, "", "unEd")
        Finally
            dockPanel.ResumeLayout(True, True)
        End Try
    End Sub
    Private Function GetNewMDIChildWindow(ByVal form_name As String) As DockContent
        Dim lib_form As DockContent = Nothing

        Try
            Select Case form_name
                ' Names are accepted with or without the "unEd." prefix. Any other name returns
                ' Nothing. No window gets Me as MdiParent: DockPanelSuite 3 takes it off again as it
                ' shows the window, which throws under Mono.
                Case "unEdFrmTableEdit", "unEd.unEdFrmTableEdit"
                    lib_form = New unEdFrmTableEdit
                Case "unEdFrmSheet", "unEd.unEdFrmSheet"
                    lib_form = New unEdFrmSheet
                Case "unEdFrmPlan", "unEd.unEdFrmPlan"
                    lib_form = New unEdFrmPlan
                Case "unEdFrmLayout", "unEd.unEdFrmLayout"
                    lib_form = New unEdFrmLayout
                Case "unEdFrmProperties", "unEd.unEdFrmProperties"
                    lib_form = New unEdFrmProperties
                    'not allows this window to be closed
                    lib_form.CloseButtonVisible = False
                Case "unEdFrmDataset", "unEd.unEdFrmDataset"
                    lib_form = New unEdFrmDataset
                    'not allows this window to be closed
                    lib_form.CloseButtonVisible = False
                Case "unEdFrmErrorLog", "unEd.unEdFrmErrorLog"
                    lib_form = New unEdFrmErrorLog
                    'not allows this window to be closed
                    lib_form.CloseButtonVisible = False
            End Select

            If lib_form IsNot Nothing Then
                ' Every created window shows its icon.
                lib_form.ShowIcon = True
            End If

        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:GetNewMDIChildWindow", exc, "", "unEd")
        End Try

        Return lib_form
    End Function
    Public Sub RefreshUndoRedoMenuTool()
        ' The menu items and toolbar buttons share CanUndo and CanRedo. This runs after each undo
        ' and redo and at the end of ApplyEditModeRestriction.
        mnuEditUndo.Enabled = unEdHistory.CanUndo
        toolUndo.Enabled = unEdHistory.CanUndo

        mnuEditRedo.Enabled = unEdHistory.CanRedo
        toolRedo.Enabled = unEdHistory.CanRedo
    End Sub
    Private Sub SplashScreen_Show()
        ' An existing splash form is reused. DoEvents lets it paint before the long startup steps
        ' in Shown block the UI thread.
        If frmSplash Is Nothing Then
            ' Pokud není formulář načítání otevřen

            ' Vytvoří instanci formuláře načítání
            frmSplash = New unEdFrmSplash
        End If
        ' Zobrazení formuláře načítání

        frmSplash.Show(Me)
        ' Přenos řízení ostatním aplikacím
        My.Application.DoEvents()
        'Set focus to the splash screen
        frmSplash.Focus()
    End Sub
    Private Sub SplashScreen_Close()
        If frmSplash IsNot Nothing Then
            frmSplash.Close()
            frmSplash.Dispose()
            ' The field is set to Nothing after Dispose so the next SplashScreen_Show builds a new
            ' instance, since a disposed form cannot be shown again.
            frmSplash = Nothing
        End If
    End Sub
    Private Sub ConnectPropertyGrid()
        Try
            ' Binds the first properties window's grid and label list to the property editor. With
            ' no such window in the panel, nothing happens.
            For Each objDock In dockPanel.Contents
                If objDock.GetType Is GetType(unEdFrmProperties) Then
                    'Load table
                    With CType(objDock, unEdFrmProperties)
                        Call unEdProperiesEditor.InitialisePropertyGrid(.propGrid, .lblList)
                    End With
                    Exit For
                End If
            Next
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:ConnectPropertyGrid", exc, "", "unEd")
        End Try
    End Sub
    Private Sub CreateLayoutGridFromTables(ByVal GridTable As String, ByVal DescriptionTable As String)
        Dim lib_grid As structGrid

        Try
            ' Builds a layout grid of rectangular cells from GridTable and adds it to objGrids. A
            ' grid table with no features adds nothing at all.
            If objTables(GridTable).Features.Count > 0 Then
                lib_grid.name = String.Concat(GridTable, "_g")
                If objGrids.ContainsKey(lib_grid.name) Then
                    ' The name is GridTable & "_g". If that name is taken, "_" and the current
                    ' grid count are appended, so for table "s" with three grids the name becomes
                    ' "s_g_3".
                    lib_grid.name = String.Concat(lib_grid.name, "_", CStr(objGrids.Count))
                End If

                lib_grid.rect_style = CType(CreateNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon), IGraphicObjectRegionStyle)
                ' The cell outline copies the first feature's style, and the brush is then set to
                ' NoBrush so the cells are not filled.
                lib_grid.rect_style.Copy(objTables(GridTable).Features(0).Style)
                With lib_grid.rect_style
                    If .Brush Is Nothing Then
                        .Brush = New Global.sellaTia.Style.clsBrush
                    End If
                    .Brush.Type = enumBrushType.NoBrush
                End With

                lib_grid.grid = New List(Of structGridObjects)
                'the rectangle of the grid is a perfect rectangle
                Dim vertexes As List(Of unEdPoint)

                Dim fea_max As Integer
                fea_max = objTables(GridTable).Features.Count - 1
                ' Using description text tables
                If objTables(GridTable).FeatureType = enumFeatureType.Region Then
                    ' Region tables: each enabled feature with at least one vertex becomes one
                    ' cell, the bounding rectangle of its vertices, named by its feature index.
                    Dim count_of_object As Integer
                    Dim list_of_points As List(Of unEdPoint)
                    list_of_points = Nothing

                    For i As Integer = 0 To fea_max
                        If objTables(GridTable).Features(i) IsNot Nothing AndAlso objTables(GridTable).Features(i).Enabled Then
                            vertexes = objTables(GridTable).Features(i).GraphicObject.Vertexes
                            count_of_object = vertexes.Count
                            If count_of_object > 0 Then
                                list_of_points = vertexes

                                Dim small_grid As structGridObjects
                                small_grid.name = i.ToString
                                small_grid.description = i.ToString
                                small_grid.graphic_object = New clsGraphicObject(enumGraphicObjectType.enumPolygon, GetRectBounds(list_of_points))

                                lib_grid.grid.Add(small_grid)
                            End If
                        End If
                    Next
                Else
                    'Only lines

                    Dim list_of_points As List(Of unEdPoint)
                    ' Line tables: cells are built from the points where pairs of enabled line
                    ' features intersect.
                    Dim out_point As unEdPoint

                    list_of_points = New List(Of unEdPoint)
                    out_point = New unEdPoint

                    'creates list of intersection points of lines
                    For i As Integer = 0 To fea_max
                        If objTables(GridTable).Features(i) IsNot Nothing AndAlso objTables(GridTable).Features(i).Enabled Then
                            For j As Integer = 0 To fea_max
                                ' Both orders of each pair are tested. A point is skipped when
                                ' Contains already finds it in the list.
                                If objTables(GridTable).Features(j) IsNot Nothing AndAlso objTables(GridTable).Features(j).Enabled AndAlso i <> j AndAlso IntersectionOfTwoLines(objTables(GridTable).Features(i).GraphicObject.Vertexes, objTables(GridTable).Features(j).GraphicObject.Vertexes, out_point, True, True) AndAlso Not list_of_points.Contains(out_point) Then
                                    ' A new point is built from out_point because out_point is
                                    ' reused as the output of every later intersection call.
                                    list_of_points.Add(New unEdPoint(out_point))
                                End If
                            Next
                        End If
                    Next

                    'Tids out grids
                    If list_of_points.Count > 0 Then
                        fea_max = list_of_points.Count - 1

                        'Seeking only for: A -> (B, C) while  A.X < B.X and A.Y > C.Y . A is the SW corner, B is the SE corner and C is the NW corner
                        Dim x_from_y, y_from_x As Double
                        Dim x_from_y_ind, y_from_x_ind As Integer
                        Dim distance As Double

                        x_from_y = -1
                        y_from_x = -1
                        x_from_y_ind = -1
                        y_from_x_ind = -1
                        distance = -1

                        ' For each point, the nearest point with the same Y and a larger X, and
                        ' the nearest point with the same X and a smaller Y, are searched, using
                        ' exact coordinate equality. -1 marks "none found yet".
                        For i As Integer = 0 To fea_max
                            x_from_y = -1
                            y_from_x = -1
                            x_from_y_ind = -1
                            y_from_x_ind = -1

                            For j As Integer = 0 To fea_max
                                If i <> j Then
                                    If list_of_points(i).Y = list_of_points(j).Y AndAlso list_of_points(i).X < list_of_points(j).X Then
                                        distance = PointToPointDistance(list_of_points(i), list_of_points(j), False)
                                        If x_from_y = -1 OrElse x_from_y > distance Then
                                            x_from_y = distance
                                            x_from_y_ind = j
                                        End If
                                    End If
                                    If list_of_points(i).X = list_of_points(j).X AndAlso list_of_points(i).Y > list_of_points(j).Y Then
                                        distance = PointToPointDistance(list_of_points(i), list_of_points(j), False)
                                        If y_from_x = -1 OrElse y_from_x > distance Then
                                            y_from_x = distance
                                            y_from_x_ind = j
                                        End If
                                    End If
                                End If
                            Next

                            'end write new grid
                            If x_from_y_ind > -1 AndAlso y_from_x_ind > -1 Then
                                ' Example: intersections (0,0), (10,0), (20,0), (0,10), (10,10),
                                ' (20,10). Point (0,10) finds (10,10) and (0,0), which gives the
                                ' cell 0..10 by 0..10. Point (20,10) has no point to its right and
                                ' the bottom row has no point below, so six points give two cells.
                                Dim vertexes2 As New List(Of unEdPoint)
                                vertexes2.Add(list_of_points(i))
                                vertexes2.Add(list_of_points(x_from_y_ind))
                                vertexes2.Add(list_of_points(y_from_x_ind))

                                Dim small_grid As structGridObjects
                                small_grid.name = i.ToString
                                small_grid.description = i.ToString
                                small_grid.graphic_object = New clsGraphicObject(enumGraphicObjectType.enumPolygon, GetRectBounds(vertexes2))

                                lib_grid.grid.Add(small_grid)
                            End If
                        Next
                    End If
                End If

                'go to description text in DescriptionTable
                lib_grid.text_style = CType(CreateNewGraphicObjectStyle(enumGraphicObjectType.enumText), IGraphicObjectTextStyle)
                ' Size -1 marks that no description font has been copied yet.
                lib_grid.text_style.Font.Size = -1

                If DescriptionTable.Length > 0 AndAlso objTables(DescriptionTable).Features.Count > 0 Then
                    ' The label font is copied from the first feature of the description table,
                    ' whose style is cast to a text style.
                    lib_grid.text_style.Font.Copy(CType(objTables(DescriptionTable).Features(0).Style, IGraphicObjectTextStyle).Font)

                    Dim small_max As Integer
                    small_max = lib_grid.grid.Count - 1
                    Dim rect_vertexes As List(Of unEdPoint)
                    Dim lib2_grid As structGridObjects

                    fea_max = objTables(DescriptionTable).Features.Count - 1
                    For i As Integer = 0 To fea_max
                        If objTables(DescriptionTable).Features(i) IsNot Nothing AndAlso objTables(DescriptionTable).Features(i).Enabled Then
                            With objTables(DescriptionTable).Features(i)
                                For j As Integer = 0 To small_max
                                    rect_vertexes = lib_grid.grid(j).graphic_object.Vertexes
                                    ' A text feature labels the first cell whose rectangle
                                    ' contains its first vertex. The cell is read into a local,
                                    ' renamed with the text and written back by index.
                                    If PointInRectBounds(rect_vertexes, .GraphicObject.Vertex(0)) Then
                                        lib2_grid = lib_grid.grid(j)
                                        lib2_grid.name = CType(.Style, IGraphicObjectTextStyle).Text
                                        lib2_grid.description = lib2_grid.name
                                        lib_grid.grid(j) = lib2_grid

                                        Exit For
                                    End If
                                Next
                            End With
                        End If
                    Next
                End If

                ' If no description table was given, or the copied font also reports -1, the size
                ' falls back to 100.
                If lib_grid.text_style.Font.Size = -1 Then
                    lib_grid.text_style.Font.Size = 100
                End If

                lib_grid.text_style.Font.LineAlignment = Drawing.StringAlignment.Center
                lib_grid.text_style.Font.Alignment = Drawing.StringAlignment.Center

                ' Text is centred both ways in each cell, and the finished grid is added under the
                ' name chosen above.
                objGrids.Add(lib_grid.name, lib_grid)
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:CreateLayoutGridFromTables", exc, "", "unEd")
        End Try
    End Sub
    Private Sub StartOpenProcedure()
        Try
            'Opens if the name of the project is passed in command line argument
            Dim success As Boolean
            Dim ext As String
            success = False
            ' Only the first argument is used, and only if it names an existing file. Otherwise
            ' BRARAREX products show the start dialog.
            If My.Application.CommandLineArgs.Count > 0 Then
                ext = My.Application.CommandLineArgs.Item(0)
                If ext.Length > 0 AndAlso My.Computer.FileSystem.FileExists(ext) Then
                    ' Only the project name is set here. The file is loaded later in Shown by
                    ' OpenApplicationInfoProjectName.
                    ApplicationInfo.ProjectName = ext
                    success = True
                End If
            End If

            'start of windows form by dialogue with user
            If Not success AndAlso ApplicationInfo.ProductName.ToUpper.Contains("BRARAREX") Then
                Dim frm As New unEdFrmStart
                ' The start dialog is TopMost and modal with this form as owner, so the rest of
                ' the startup sequence waits until it closes.
                frm.TopMost = True
                frm.ShowDialog(Me)
            End If
        Catch exc As Exception
            Call unEdMain.GlobalWriteError("unEdMDIForm:StartOpenProcedure", exc, "", "unEd")
        End Try
    End Sub
#End Region
End Class
