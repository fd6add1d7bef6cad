' Builds the plugin's top-level menu and handles its clicks. AddMenuItems gives every sub-item a
' name made of strBaseName plus a suffix, and MenuItem_Click chooses its action by that same name,
' so the two lists of suffixes must stay in step. The "_Show" item and the drawing code share the
' bDrawDMT flag. The item is checked when the menu is built and re-checked after each toggle.
' Every click first needs the host service and module 32; without them a click does nothing.
Partial Public Class unEdDMT
    Implements sellaTia.TypeLib.IPlugin

    Private Sub AddMenuItems(ByVal ms As MenuStrip)
        Try
            ' Removing an item with the same key first means calling this again replaces the menu
            ' instead of adding a second copy.
            If ms.Items.ContainsKey(strBaseName) Then ms.Items.RemoveByKey(strBaseName)

            Dim mnuNew As New ToolStripMenuItem
            mnuNew = New ToolStripMenuItem
            mnuNew.Name = strBaseName
            mnuNew.Text = strPluginName


            mnuNew.DropDownItems.Add("Zobrazit", Nothing, AddressOf MenuItem_Click)
            ' The new item is always the last in the collection, so Count - 1 finds it. This Name
            ' is the key matched by the Case labels in MenuItem_Click.
            mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1).Name = strBaseName & "_Show"
            ' The check mark starts from the current bDrawDMT value, so it matches whether the
            ' model is being drawn.
            DirectCast(mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1), ToolStripMenuItem).Checked = bDrawDMT

            mnuNew.DropDownItems.Add(New ToolStripSeparator)

            mnuNew.DropDownItems.Add("Info", Nothing, AddressOf MenuItem_Click)
            mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1).Name = strBaseName & "_Info"

            mnuNew.DropDownItems.Add("Načtení dat modelu", Nothing, AddressOf MenuItem_Click)
            mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1).Name = strBaseName & "_LoadData"

            mnuNew.DropDownItems.Add("Nástroje", Nothing, AddressOf MenuItem_Click)
            mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1).Name = strBaseName & "_Tools"

            ' The MikeUrban item appears only in a host whose name contains BRARAREX in any letter
            ' case, and only with module 30 licensed.
            If unEdDMTMain.unEdService.GetApplicationName.ToUpper.Contains("BRARAREX") Then
                If unEdDMTMain.unEdService.IsModuleLicenced(30) Then
                    mnuNew.DropDownItems.Add("Doplnit terény projektu MikeUrban", Nothing, AddressOf MenuItem_Click)
                    mnuNew.DropDownItems(mnuNew.DropDownItems.Count - 1).Name = strBaseName & "_MikeUrban"
                End If
            End If

            ' IndexOfKey returns -1 when there is no "mnuGIS" item, so ndx + 1 = 0 and the menu is
            ' inserted first in the strip.
            Dim ndx As Integer = ms.Items.IndexOfKey("mnuGIS")
            ms.Items.Insert(ndx + 1, mnuNew)

        Catch ex As Exception
            ' Any failure before the Insert is logged, and the menu is then left out entirely
            ' rather than shown half built.
            unEdDMTMain.GlobalWriteError("unEdDMT:AddMenuItems", ex, "")
        End Try
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As EventArgs)
        Try
            ' Even the Info and Show items are ignored unless module 32 is licensed. The exact
            ' type check rejects senders of derived types.
            If unEdDMTMain.unEdService Is Nothing _
                OrElse unEdDMTMain.unEdService.IsModuleLicenced(32) = False _
                OrElse Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

            Select Case DirectCast(sender, ToolStripMenuItem).Name
                Case strBaseName & "_Show"
                    ' RedrawBackground reads this flag. Redraw makes the host repaint, so the
                    ' toggle shows at once.
                    bDrawDMT = Not bDrawDMT
                    DirectCast(sender, ToolStripMenuItem).Checked = bDrawDMT
                    unEdDMTMain.unEdService.Redraw()
                Case strBaseName & "_Info"
                    MessageBox.Show(sellaTiaDMTTin.GetDMTInfo(), unEdDMTMain.unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.prompt_dmt_info"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case strBaseName & "_LoadData"
                    ' Argument 0 here and 1 for MikeUrban choose the dialogue variant. Loading
                    ' runs only when the returned path names an existing file.
                    Dim dmtFileName As String = unEdDMTMain.ShowOpenFileDialogue(0)
                    If My.Computer.FileSystem.FileExists(dmtFileName) Then sellaTiaDMTTin.LoadDMTModel(dmtFileName)
                Case strBaseName & "_Tools"
                    ' Using disposes the form after the modal dialog closes. The main form is its
                    ' owner.
                    Using frmDMTTools As New unEdDMTTools
                        frmDMTTools.ShowDialog(unEdDMTMain.unEdService.GetMainForm)
                    End Using
                Case strBaseName & "_MikeUrban"
                    Dim mikeUrbanFileName As String = unEdDMTMain.ShowOpenFileDialogue(1)
                    If My.Computer.FileSystem.FileExists(mikeUrbanFileName) Then unEdDMTMikeUrban.UpdateDataOfMikeUrbanProject(mikeUrbanFileName)
            End Select

        Catch ex As Exception
            ' The sender's text is logged as context for the failure.
            unEdDMTMain.GlobalWriteError("unEdDMT:MenuItem_Click", ex, sender.ToString)
        End Try
    End Sub

End Class
