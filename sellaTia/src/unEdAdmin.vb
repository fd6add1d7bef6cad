''' <summary>
''' Administrative commands for the main MDI form, each restore or rename step driven by modal
''' dialogs that end quietly when the user cancels or picks nothing. Restoring a deleted feature and
''' renaming structures both reuse one unEdFrmList instance, refilling and reshowing it, so each
''' later step depends on the selection read from the previous one. The rename command copies a name
''' attribute of the enabled, selected features of a table into a MikeUrban database through OleDb,
''' running a table-specific list of parameterised UPDATE statements per feature. Meanwhile the
''' progress helpers drive the form's status bar progress control.
''' </summary>
Module unEdAdmin

    Friend Sub UndeleteFeatures(ByVal frmMain As unEdMDIForm)
        Try
            Dim frmList As New unEdFrmList
            frmList.Text = "Vyberte tabulku"
            ' The answer only chooses which tables fill the list; declining it lists the feature
            ' tables through ListAllFeatureTables with True.
            If (MessageBox.Show("Zobrazit jen systémové tabulky?", "Typ tabulek",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                frmList.ListAllSystemFeatureTables()
            Else
                frmList.ListAllFeatureTables(True)
            End If
            frmList.ShowDialog()
            ' Both an OK result and a real selection are required, since the list can be confirmed
            ' with nothing chosen; otherwise the command ends without change.
            If (frmList.DialogResult = DialogResult.OK AndAlso frmList.lstList.SelectedIndex > -1) Then
                Dim strTableName As String = frmList.lstList.SelectedItem.ToString
                ' The same form is refilled and reshown, so the table name must be read before
                ' ListAllDeletedFeatures replaces the list contents.
                frmList.Text = "Vyberte ID objektu"
                frmList.ListAllDeletedFeatures(strTableName)
                frmList.ShowDialog()
                If (frmList.DialogResult = DialogResult.OK AndAlso frmList.lstList.SelectedIndex > -1) Then
                    Dim strID As String = frmList.lstList.SelectedItem.ToString
                    ' The chosen list text is passed as the ID to the table's GetDeletedFeature;
                    ' restoring means setting Enabled back to True on the returned feature, and a
                    ' Nothing result leaves everything unchanged.
                    Dim objFeature As TypeLib.IFeature = objTables(strTableName).GetDeletedFeature(strID)
                    If (Not objFeature Is Nothing) Then
                        objFeature.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdAdmin:UndeleteFeatures", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub ComputerInfo(ByVal frmMain As unEdMDIForm)
        Try
            Dim objSB As New Text.StringBuilder

            ' Each section header is a star line, a newline, the section name, a newline and
            ' another star line, so the name stands on its own line in the message box.
            objSB.AppendLine(String.Format("*********{0}{1}{2}**********", vbNewLine, "OS Info", vbNewLine))
            objSB.AppendLine(String.Format("GetOperatingSystemInfo_Name: {0}", unEdInfo.GetOperatingSystemInfo_Name))
            objSB.AppendLine(String.Format("GetOperatingSystemInfo_Version: {0}", unEdInfo.GetOperatingSystemInfo_Version))
            objSB.AppendLine(String.Format("GetOperatingSystemInfo_ComputerName: {0}", unEdInfo.GetOperatingSystemInfo_ComputerName))
            objSB.AppendLine(String.Format("GetOperatingSystemInfo_WindowsDirectory: {0}", unEdInfo.GetOperatingSystemInfo_WindowsDirectory))

            objSB.AppendLine(String.Format("*********{0}{1}{2}**********", vbNewLine, "CS Info", vbNewLine))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_Domain: {0}", unEdInfo.GetComputerSystemInfo_Domain))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_DomainRole: {0}", unEdInfo.GetComputerSystemInfo_DomainRole))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_SystemType: {0}", unEdInfo.GetComputerSystemInfo_SystemType))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_Manufacturer: {0}", unEdInfo.GetComputerSystemInfo_Manufacturer))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_Model: {0}", unEdInfo.GetComputerSystemInfo_Model))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_NumberOfProcessors: {0}", unEdInfo.GetComputerSystemInfo_NumberOfProcessors))
            objSB.AppendLine(String.Format("GetComputerSystemInfo_TotalPhysicalMemory: {0}", unEdInfo.GetComputerSystemInfo_TotalPhysicalMemory))

            objSB.AppendLine(String.Format("*********{0}{1}{2}**********", vbNewLine, "BB Info", vbNewLine))
            objSB.AppendLine(String.Format("GetBaseBoardInfo_Product: {0}", unEdInfo.GetBaseBoardInfo_Product))
            objSB.AppendLine(String.Format("GetBaseBoardInfo_Manufacturer: {0}", unEdInfo.GetBaseBoardInfo_Manufacturer))
            objSB.AppendLine(String.Format("GetBaseBoardInfo_SerialNumber: {0}", unEdInfo.GetBaseBoardInfo_SerialNumber))

            objSB.AppendLine(String.Format("*********{0}{1}{2}**********", vbNewLine, "HW Info", vbNewLine))
            objSB.AppendLine(String.Format("GetHWInfo_ProcessorId: {0}", unEdInfo.GetHWInfo_ProcessorId))
            objSB.AppendLine(String.Format("GetHWInfo_CDROMDrive: {0}", unEdInfo.GetHWInfo_CDROMDrive))
            objSB.AppendLine(String.Format("GetHWInfo_MACAddress: {0}", unEdInfo.GetHWInfo_MACAddress))

            objSB.AppendLine(String.Format("*********{0}{1}{2}**********", vbNewLine, "LD Info", vbNewLine))
            ' The disk value starts on a new line after its label, which suits a value spanning
            ' several lines.
            objSB.AppendLine(String.Format("GetLogicalDiskInfo_HardDisks: {0}{1}", vbNewLine, unEdInfo.GetLogicalDiskInfo_HardDisks))

            MessageBox.Show(objSB.ToString, "Comuper Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdAdmin:ComputerInfo", ex, "", "unEd")
        End Try
    End Sub

    Friend Sub RenameStructuresInTargetProject(ByVal frmMain As unEdMDIForm)
        '---------------------------------------------------------------------------------------------------
        ' Procedure   : RenameStructuresInTargetProject
        ' DateTime    : 06.12.2023 11:19
        ' Source      : unEdAdmin
        '---------------------------------------------------------------------------------------------------
        Dim frmList As New unEdFrmList
        frmList.Text = "Vyberte cílový typ projektu"
        Dim lst As New List(Of String)
        lst.Add("Vybrané šachty → MikeUrban")
        lst.Add("Vybrané úseky → MikeUrban")
        frmList.ListReferencedList(lst)
        frmList.ShowDialog()
        If (frmList.DialogResult = DialogResult.OK AndAlso frmList.lstList.SelectedIndex > -1) Then
            Dim strTableName As String = String.Empty
            ' The list index picks the sellaTia table: the first entry gives k_uzel, the second
            ' k_usek; any other index leaves the name empty and the length check below ends the
            ' command.
            Select Case frmList.lstList.SelectedIndex
                Case 0
                    strTableName = "k_uzel"
                Case 1
                    strTableName = "k_usek"
            End Select
            If (strTableName.Length > 0) Then
                frmList.Text = "Vyberte atribut s novým názvem objektu"
                ' Only String fields of the chosen table are offered, because the chosen field's
                ' value becomes the new MUID text in the target database.
                frmList.ListAllFields(strTableName, GetType(String))
                frmList.ShowDialog()
                If (frmList.DialogResult = DialogResult.OK AndAlso frmList.lstList.SelectedIndex > -1) Then
                    Dim strFieldNameNewStructureName As String = frmList.lstList.SelectedItem.ToString

                    ' A cancelled file dialog returns an empty string, which the length check
                    ' below treats as the user backing out.
                    Dim strFullFileName As String = GetFileFromOpenFileDialogue("Databáze MikeUrban", "MikeUrban (*.mdb)|*.mdb")

                    If (strFieldNameNewStructureName.Length > 0 AndAlso strFullFileName.Length > 0) Then
                        ' Only features that are both enabled and selected are renamed; an empty
                        ' or Nothing result ends the command before any database is opened.
                        Dim lstFeatures As List(Of TypeLib.IFeature) = objTables(strTableName).SelectFeatures("ENABLED=True and SELECTED=True")
                        If (Not lstFeatures Is Nothing AndAlso lstFeatures.Count > 0) Then
                            Dim objOLEDBConnection As System.Data.OleDb.OleDbConnection = unEdDataADO.GetOleDBConnection(strFullFileName, False)
                            If (Not objOLEDBConnection Is Nothing) Then
                                ' The same table name that chose the features selects the UPDATE
                                ' list, so the two stay in step: k_uzel renames nodes and their
                                ' references, k_usek renames links.
                                Dim lstStrSQL As List(Of String) = GetListOfSQLForMikeUrban(strTableName)
                                If Not (lstStrSQL Is Nothing OrElse lstStrSQL.Count < 1) Then
                                    StartProgress(frmMain)
                                    Dim objCommand As System.Data.OleDb.OleDbCommand = Nothing
                                    Dim intCountObjects As Integer = lstFeatures.Count - 1
                                    Dim intCountSQL As Integer = lstStrSQL.Count - 1
                                    Dim intLastProgress As Integer = 0
                                    ProgressValue(frmMain, intLastProgress)
                                    For i As Integer = 0 To intCountObjects
                                        ' Progress is the share of features already processed,
                                        ' e.g. with 250 features, i = 5 gives CInt(100*5/250) = 2;
                                        ' the bar is only touched when that integer changes, and
                                        ' with 4 features the values shown are 0, 25, 50 and 75.
                                        If Not intLastProgress = CInt(100 * i / (intCountObjects + 1)) Then
                                            intLastProgress = CInt(100 * i / (intCountObjects + 1))
                                            ProgressValue(frmMain, intLastProgress)
                                        End If
                                        For j As Integer = 0 To intCountSQL
                                            ' A fresh command is built per statement and feature;
                                            ' the OleDb provider binds the ? placeholders by
                                            ' position, so NewName must be added first for SET and
                                            ' OldName second for WHERE, whatever their names.
                                            objCommand = New System.Data.OleDb.OleDbCommand(lstStrSQL(j), objOLEDBConnection)
                                            objCommand.Parameters.AddWithValue("@NewName", lstFeatures(i).DataRow(strFieldNameNewStructureName).ToString)
                                            ' Rows change only where the target column still
                                            ' equals the feature's sellaTiaID as text, so features
                                            ' with no matching MikeUrban row are passed over
                                            ' without error.
                                            objCommand.Parameters.AddWithValue("@OldName", Convert.ToString(lstFeatures(i).sellaTiaID))
                                            Try
                                                objCommand.ExecuteNonQuery()
                                            Catch ex As Exception
                                                unEdMain.GlobalWriteError("unEdAdmin:RenameStructuresInTargetProject", ex, "", "unEd")
                                            End Try
                                        Next
                                    Next
                                    objOLEDBConnection.Close()
                                    objOLEDBConnection.Dispose()
                                    EndProgress(frmMain)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the open file dialog and returns the selected file name or an empty string
    ''' </summary>
    ''' <param name="strTitle"></param>
    ''' <param name="strFilter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileFromOpenFileDialogue(strTitle As String, strFilter As String) As String
        Dim strFullFileName As String = String.Empty
        Dim objOpenFileDialog As New OpenFileDialog
        objOpenFileDialog.Title = strTitle
        With objOpenFileDialog
            ' An empty remembered directory is replaced by the user's Personal folder and stored
            ' back in ApplicationInfo.DirectoryPath, so later dialogs start there too.
            If (ApplicationInfo.DirectoryPath.Length < 1) Then
                ApplicationInfo.DirectoryPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If
            .InitialDirectory = ApplicationInfo.DirectoryPath
            .Multiselect = False
            .CheckFileExists = True
            .Filter = strFilter
            .FilterIndex = 1
        End With
        If (objOpenFileDialog.ShowDialog = DialogResult.OK) Then
            strFullFileName = objOpenFileDialog.FileName
        End If
        objOpenFileDialog.Dispose()
        objOpenFileDialog = Nothing
        Return strFullFileName
    End Function

    ''' <summary>
    ''' Returns Nothing for any table other than k_uzel or k_usek, which the caller treats as
    ''' nothing to run; every statement has exactly two ? placeholders, new value then old value,
    ''' matching the two parameters the caller adds.
    ''' </summary>
    Private Function GetListOfSQLForMikeUrban(ByVal strTableName As String) As List(Of String)
        Dim lstStr As List(Of String) = Nothing
        If (strTableName.Equals("k_uzel")) Then
            lstStr = New List(Of String)
            ' The node's own MUID is renamed, then each table column holding a node ID; from and
            ' to ends of links, pumps, weirs, orifices and valves are separate statements because
            ' each column is matched on its own.
            lstStr.Add("UPDATE msm_Node SET MUID=? WHERE MUID=?")
            lstStr.Add("UPDATE ms_LALoadAlloc SET MOUSENodeID=? WHERE MOUSENodeID=?")
            lstStr.Add("UPDATE msm_LAAggrLoad SET NodeID=? WHERE NodeID=?")
            lstStr.Add("UPDATE msm_CatchCon SET NodeID=? WHERE NodeID=?")
            lstStr.Add("UPDATE msm_BBoundary SET NodeID=? WHERE NodeID=?")
            lstStr.Add("UPDATE msm_Link SET FROMNODE=? WHERE FROMNODE=?")
            lstStr.Add("UPDATE msm_Link SET TONODE=? WHERE TONODE=?")
            lstStr.Add("UPDATE msm_Pump SET FROMNODE=? WHERE FROMNODE=?")
            lstStr.Add("UPDATE msm_Pump SET TONODE=? WHERE TONODE=?")
            lstStr.Add("UPDATE msm_Weir SET FROMNODE=? WHERE FROMNODE=?")
            lstStr.Add("UPDATE msm_Weir SET TONODE=? WHERE TONODE=?")
            lstStr.Add("UPDATE msm_Orifice SET FROMNODE=? WHERE FROMNODE=?")
            lstStr.Add("UPDATE msm_Orifice SET TONODE=? WHERE TONODE=?")
            lstStr.Add("UPDATE msm_Valve SET FROMNODE=? WHERE FROMNODE=?")
            lstStr.Add("UPDATE msm_Valve SET TONODE=? WHERE TONODE=?")
        ElseIf (strTableName.Equals("k_usek")) Then
            lstStr = New List(Of String)
            lstStr.Add("UPDATE msm_Link SET MUID=? WHERE MUID=?")
        End If
        Return lstStr
    End Function

    ''' <summary>
    ''' Resets the bar to its minimum and shows the wait cursor; DoEvents lets the status strip and
    ''' cursor repaint before the long loop keeps the UI thread busy.
    ''' </summary>
    Private Sub StartProgress(ByVal frmMain As unEdMDIForm)
        frmMain.progress.Visible = True
        frmMain.progress.Value = frmMain.progress.Minimum
        frmMain.StatusStrip.Refresh()
        frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
    End Sub
    Private Sub ProgressValue(ByVal frmMain As unEdMDIForm, ByVal pValue As Integer)
        ' Values are clamped into Minimum..Maximum because assigning ProgressBar.Value outside
        ' that range throws.
        If (pValue < frmMain.progress.Minimum) Then pValue = frmMain.progress.Minimum
        If (pValue > frmMain.progress.Maximum) Then pValue = frmMain.progress.Maximum
        frmMain.progress.Value = pValue
        frmMain.StatusStrip.Refresh()

        ' DoEvents runs only when pValue is a multiple of 10: for 30, CInt(3)*10 = 30; for 25,
        ' CInt(2.5) rounds to 2, giving 20, so the test fails and no messages are pumped.
        If (CInt(pValue / 10) * 10 = pValue) Then
            Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' Hides the bar and restores the default cursor; in the rename command it is reached only
    ''' after all statements ran and the connection was closed.
    ''' </summary>
    Private Sub EndProgress(ByVal frmMain As unEdMDIForm)
        frmMain.progress.Visible = False
        frmMain.progress.Value = frmMain.progress.Minimum
        frmMain.Cursor = System.Windows.Forms.Cursors.Default
        Application.DoEvents()
    End Sub

End Module
