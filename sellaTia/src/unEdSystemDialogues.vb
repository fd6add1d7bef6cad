' Wraps the WinForms open, save and folder dialogs, choosing a localized filter by a numeric type
' code. The last used folder is kept in ApplicationInfo.DirectoryPath. Each function creates its
' dialog and falls back to the user's Documents folder when that shared path is empty. It then
' shows the dialog and, on OK, returns the choice and writes its folder back to
' ApplicationInfo.DirectoryPath. Exceptions are logged through GlobalWriteError instead of
' propagating, and the dialog is disposed in Finally. The open and save functions return an empty
' list or string on cancel.
Imports System.IO
Module unEdSystemDialogues
    ''' <summary>
    ''' Type codes 0 to 9 each pick a filter; any other code leaves the dialog with no filter set.
    ''' </summary>
    Friend Function ShowOpenFileDialogue(WhatType As Short, strTitle As String, boolMultiSelect As Boolean, boolCheckFileExists As Boolean, Optional strFileName As String = "") As List(Of String)
        Dim lstReturn As New List(Of String)
        Dim dlg As OpenFileDialog = Nothing
        Try
            dlg = New OpenFileDialog
            With dlg
                .Title = strTitle
                ' Fills the shared path once so every later dialog starts in Documents until the
                ' user picks something.
                If ApplicationInfo.DirectoryPath.Length < 1 Then
                    ApplicationInfo.DirectoryPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
                .InitialDirectory = ApplicationInfo.DirectoryPath
                .Multiselect = boolMultiSelect
                .CheckFileExists = boolCheckFileExists
                If strFileName.Length > 0 Then .FileName = strFileName
                ' For project files, the provider named in the connection string decides between
                ' the accdb, mdb and sqlite filters, with sqlite as the fallback.
                If WhatType = 0 Then
                    If ApplicationInfo.ConnectionString.Contains("Provider=Microsoft.ACE.OLEDB.12.0;") Then
                        .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.project_files_accdb")
                    ElseIf ApplicationInfo.ConnectionString.Contains("Provider=Microsoft.Jet.OLEDB.4.0;") Then
                        .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.project_files_mdb")
                    Else
                        .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.project_files_sqlite")
                    End If
                ElseIf WhatType = 1 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.vector_files")
                ElseIf WhatType = 2 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.raster_files")
                ElseIf WhatType = 3 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.document_files")
                ElseIf WhatType = 4 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.personal_database_files")
                ElseIf WhatType = 5 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.structure_files")
                    ' Overrides the remembered folder with a fixed subfolder of
                    ' SpecialFolderMyDocuments; type 7 does the same with another subfolder.
                    .InitialDirectory = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, "UpdateTable")
                ElseIf WhatType = 6 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.data_transfer_files")
                ElseIf WhatType = 7 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.pattern_files")
                    .InitialDirectory = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, "UpdateStructure")

                ElseIf WhatType = 8 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.attributes_synchronization_files")

                ElseIf WhatType = 9 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.thematic_maps_files")
                End If

                ' FilterIndex is one-based, so the first entry of the chosen filter is
                ' preselected.
                .FilterIndex = 1
            End With
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The dialog's own Multiselect is checked; if FileNames comes back empty, the
                ' single FileName is used so the list never stays empty after OK.
                If dlg.Multiselect = True Then
                    If dlg.FileNames.Count > 0 Then
                        For i As Integer = 0 To dlg.FileNames.Count - 1
                            lstReturn.Add(dlg.FileNames(i))
                        Next
                    Else
                        lstReturn.Add(dlg.FileName)
                    End If
                Else
                    lstReturn.Add(dlg.FileName)
                End If
                ' Only types 0 to 4 update the remembered folder, so picks from the fixed-folder
                ' and other types leave it as it was; with several files selected, the folder
                ' comes from FileName.
                If WhatType < 5 Then
                    Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(dlg.FileName)
                    ApplicationInfo.DirectoryPath = fi.DirectoryName
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdSystemDialogues:ShowOpenFileDialogue", ex, "", "unEd")
        Finally
            ' Disposal happens on success, cancel and error alike.
            If dlg IsNot Nothing Then dlg.Dispose()
        End Try
        Return lstReturn
    End Function
    ''' <summary>
    ''' Only codes 0, 1 and 2 set a filter, and these codes differ from those of
    ''' ShowOpenFileDialogue.
    ''' </summary>
    Friend Function ShowSaveFileDialogue(WhatType As Short, strTitle As String) As String
        Dim strReturn As String = String.Empty
        Dim dlg As SaveFileDialog = Nothing
        Try
            dlg = New SaveFileDialog
            With dlg
                .Title = strTitle
                If WhatType = 0 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.project_files_sqlite")
                ElseIf WhatType = 1 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.thematic_maps_files")
                ElseIf WhatType = 2 Then
                    .Filter = unEdLanguage.UpdateLanguageOfItem("dialogue.structure_files")
                    ' Type 2 keeps this subfolder because the remembered path is applied below
                    ' only to other types.
                    .InitialDirectory = My.Computer.FileSystem.CombinePath(SpecialFolderMyDocuments, "UpdateTable")
                End If
                .FilterIndex = 1
                ' Lets the user name a file that does not yet exist.
                .CheckFileExists = False
                If ApplicationInfo.DirectoryPath.Length < 1 Then
                    ApplicationInfo.DirectoryPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
                If WhatType <> 2 Then .InitialDirectory = ApplicationInfo.DirectoryPath
            End With
            ' Every type, type 2 included, writes the chosen file's folder back as the remembered
            ' path.
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                strReturn = dlg.FileName
                Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(strReturn)
                ApplicationInfo.DirectoryPath = fi.DirectoryName
            End If
        Catch ex As Exception
            GlobalWriteError("unEdSystemDialogues:ShowOpenFileDialogue", ex, "", "unEd")
        Finally
            If dlg IsNot Nothing Then dlg.Dispose()
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' On cancel this returns the preselected folder, not an empty string.
    ''' </summary>
    Friend Function ShowFolderBrowserDialog(strTitle As String) As String
        Dim strReturn As String = String.Empty
        Dim f As FolderBrowserDialog = Nothing
        Try
            f = New FolderBrowserDialog
            f.Description = strTitle
            ' Rooting at My Computer lets the user browse every drive.
            f.RootFolder = Environment.SpecialFolder.MyComputer
            With f
                If ApplicationInfo.DirectoryPath.Length < 1 Then
                    ApplicationInfo.DirectoryPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
                strReturn = ApplicationInfo.DirectoryPath
                ' A remembered folder that no longer exists is replaced by the folder of
                ' ApplicationInfo.ProjectName.
                If My.Computer.FileSystem.DirectoryExists(strReturn) = False Then
                    Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(ApplicationInfo.ProjectName)
                    If Not fi Is Nothing Then
                        strReturn = fi.DirectoryName
                    End If
                End If
                ' Documents is the last fallback when neither source gives a path.
                If strReturn.Length < 1 Then
                    strReturn = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
                .SelectedPath = strReturn
            End With
            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                strReturn = f.SelectedPath
                ' The chosen folder becomes the remembered path for the next dialog.
                ApplicationInfo.DirectoryPath = strReturn
            End If
        Catch ex As Exception
            GlobalWriteError("unEdSystemDialogues:ShowFolderBrowserDialog", ex, "", "unEd")
        Finally
            If f IsNot Nothing Then f.Dispose()
        End Try
        Return strReturn
    End Function

End Module
