' Drives the docked table list of the plan window and forwards picture box clicks to objCanvas.
' The main parts are a collapsible splitter, a header strip of toggle icons (picShow) that sets
' one flag on every displayed table, an owner-drawn list (lstList) with per-table checkboxes, and
' a thematic map combo (cmbList) laid over each row. Shared state is listTableNames, plus
' listOfDisplayedTableNamesIndexes, which maps each visible list row to a position in
' listTableNames. Most edits copy the structCanvasTable, change it, store it back, assign
' listTableNames to objCanvas.Tables and call PublicRedrawAll. Hit tests use the X bands where the
' icons are drawn: 5–21, 25–41, 45–61, 65–81, 85–101, and 105 and beyond for the combo.
Imports System.Windows
Imports System.Data.SQLite
Imports OSGeo.GDAL
Imports sellaTia.TypeLib

Partial Friend Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region " ----------------------------------------------------------------------------- DOCKED WINDOWS. LIST OF THEMATIC MAPS "


    ''' <summary>
    ''' Toggles the splitter between collapsed (20) and expanded (200) and keeps the chosen value in
    ''' SplitPos. The arrow and list visibility then follow in picHide_Paint.
    ''' </summary>
    Private Sub picHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHide.Click
        Try

            ' Only an exact distance of 20 counts as collapsed. Any other value, such as a
            ' user-dragged 150, counts as expanded, so the click collapses the panel to 20.
            If scSplit.SplitterDistance = 20 Then
                SplitPos = 200
            Else
                SplitPos = 20
            End If
            scSplit.SplitterDistance = SplitPos

        Catch ex As Exception
            ' Exceptions are logged through GlobalWriteError with the handler name as tag and are
            ' not rethrown, so the UI keeps running.
            GlobalWriteError("unEdFrmPlan:picHide_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub picHide_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHide.MouseHover
        Try
            ' Hover highlight: a caption-coloured background and a single border, cleared again in
            ' picHide_MouseLeave.
            picHide.BackColor = Color.FromKnownColor(KnownColor.GradientActiveCaption)
            picHide.BorderStyle = BorderStyle.FixedSingle
            picHide.Refresh()

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:picHide_MouseHover", ex, "", "unEd")
        End Try
    End Sub

    Private Sub picHide_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHide.MouseLeave
        Try
            picHide.BackColor = Color.FromKnownColor(KnownColor.Control)
            picHide.BorderStyle = BorderStyle.None
            picHide.Refresh()

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:picHide_MouseLeave", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Paints the collapse arrow and also syncs lstList visibility with the splitter state, so the
    ''' list hides or shows on the next paint of this box rather than at the click itself.
    ''' </summary>
    Private Sub picHide_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picHide.Paint
        Try
            Dim Points(2) As Point

            If scSplit.SplitterDistance = 20 Then
                If lstList.Visible Then lstList.Visible = False
                ' Collapsed state: the vertices (5,2), (5,12) and (10,7) form a triangle pointing
                ' right, inviting the user to expand.
                Points(0).Y = 2 : Points(0).X = 5
                Points(1).Y = 12 : Points(1).X = 5
                Points(2).Y = 7 : Points(2).X = 10
            Else
                If Not lstList.Visible Then lstList.Visible = True
                ' Expanded state: the vertices (10,2), (10,12) and (5,7) form a triangle pointing
                ' left, inviting the user to collapse.
                Points(0).Y = 2 : Points(0).X = 10
                Points(1).Y = 12 : Points(1).X = 10
                Points(2).Y = 7 : Points(2).X = 5
            End If
            e.Graphics.FillPolygon(System.Drawing.Brushes.Black, Points)

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:picHide_Paint", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the header toggles from the shared sprite sheet hBmpPublic. dBmpPublic maps each tile
    ''' name to its top-left point, and the "1" tile marks a set flag and "2" a clear one. Combo
    ''' index 0 (vectors) draws five icons at X 5, 25, 45, 65 and 85; index 1 (rasters) draws only
    ''' the show icon; any other index draws nothing.
    ''' </summary>
    Private Sub picShow_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picShow.Paint
        Try
            Dim rSourceBitmap As Point
            Dim rSourceBitmapRegion As RectangleF

            If cbCanvasTable.SelectedIndex = 0 Then

                If mDrawCheck_Show_Vectors Then
                    rSourceBitmap = dBmpPublic.Item("show1")
                Else
                    rSourceBitmap = dBmpPublic.Item("show2")
                End If
                ' The source region is a 15×15 tile: a tile at (30,0) gives the rectangle
                ' (30,0)–(45,15). It is copied in pixel units to X=5 on the header.
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 5, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

                If mDrawCheck_SnapMouse Then
                    rSourceBitmap = dBmpPublic.Item("snap1")
                Else
                    rSourceBitmap = dBmpPublic.Item("snap2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 25, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

                If mDrawCheck_DrawVertexes Then
                    rSourceBitmap = dBmpPublic.Item("vertex1")
                Else
                    rSourceBitmap = dBmpPublic.Item("vertex2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 45, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

                If mDrawCheck_DrawAsDefault Then
                    rSourceBitmap = dBmpPublic.Item("gray1")
                Else
                    rSourceBitmap = dBmpPublic.Item("gray2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 65, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

                If mDrawCheck_DrawDirectionArrow Then
                    rSourceBitmap = dBmpPublic.Item("direction1")
                Else
                    rSourceBitmap = dBmpPublic.Item("direction2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 85, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

            ElseIf cbCanvasTable.SelectedIndex = 1 Then

                If mDrawCheck_Show_Rasters Then
                    rSourceBitmap = dBmpPublic.Item("show1")
                Else
                    rSourceBitmap = dBmpPublic.Item("show2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, 5, 0, rSourceBitmapRegion, GraphicsUnit.Pixel)

            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:picShow_Paint", ex, "", "unEd")
        End Try
    End Sub

    Private Sub picShow_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picShow.MouseHover
        ' Focus plus Invalidate repaints the header so the icons reflect the current flag values.
        picShow.Focus()
        picShow.Invalidate()
    End Sub

    ''' <summary>
    ''' A header click flips one master flag and copies it onto every displayed table, so each row's
    ''' checkbox matches the header afterwards. The bands use strict inequalities, so a click at X=5
    ''' or X=21 hits nothing.
    ''' </summary>
    Private Sub picShow_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picShow.MouseUp
        Try
            Dim bRedraw As Boolean = False

            ' With no displayed tables the header flags are left unchanged, so they cannot drift
            ' from an empty list.
            If listOfDisplayedTableNamesIndexes.Count < 1 Then Exit Sub

            If 5 < e.Location.X And e.Location.X < 21 Then
                If cbCanvasTable.SelectedIndex = 0 Then

                    mDrawCheck_Show_Vectors = Not mDrawCheck_Show_Vectors
                    bRedraw = True

                    ' Only tables reachable through listOfDisplayedTableNamesIndexes are updated.
                    ' Tables hidden by the current vector/raster filter keep their own values.
                    For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                        Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                        structTable.Show = mDrawCheck_Show_Vectors
                        listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                    Next

                ElseIf cbCanvasTable.SelectedIndex = 1 Then

                    mDrawCheck_Show_Rasters = Not mDrawCheck_Show_Rasters
                    bRedraw = True

                    For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                        Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                        structTable.Show = mDrawCheck_Show_Rasters
                        listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                    Next

                End If

            ElseIf 25 < e.Location.X And e.Location.X < 41 Then
                ' Unlike the show band, this band and those after it do not check
                ' cbCanvasTable.SelectedIndex. A click at X=30 while rasters are listed still
                ' flips SnapMouse for every displayed table.
                mDrawCheck_SnapMouse = Not mDrawCheck_SnapMouse
                bRedraw = True

                For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                    Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                    structTable.SnapMouse = mDrawCheck_SnapMouse
                    listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                Next
            ElseIf 45 < e.Location.X And e.Location.X < 61 Then
                mDrawCheck_DrawVertexes = Not mDrawCheck_DrawVertexes
                bRedraw = True

                For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                    Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                    structTable.DrawVertexes = mDrawCheck_DrawVertexes
                    listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                Next

            ElseIf 65 < e.Location.X And e.Location.X < 81 Then
                mDrawCheck_DrawAsDefault = Not mDrawCheck_DrawAsDefault
                bRedraw = True

                For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                    Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                    structTable.DrawAsDefault = mDrawCheck_DrawAsDefault
                    listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                Next

            ElseIf 85 < e.Location.X And e.Location.X < 101 Then
                mDrawCheck_DrawDirectionArrow = Not mDrawCheck_DrawDirectionArrow
                bRedraw = True

                For i As Integer = 0 To listOfDisplayedTableNamesIndexes.Count - 1
                    Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes.Item(i))
                    structTable.DrawDirectionArrow = mDrawCheck_DrawDirectionArrow
                    listTableNames(listOfDisplayedTableNamesIndexes.Item(i)) = structTable
                Next

            End If

            ' Repaints the header and the list, hands the updated list to the canvas, then
            ' triggers the full redraw.
            If bRedraw Then
                picShow.Refresh()
                Me.lstList.Refresh()
                Me.objCanvas.Tables = listTableNames
                PublicRedrawAll(0, Nothing)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:picShow_MouseUp", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cbCanvasTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCanvasTable.SelectedIndexChanged
        ' Switching between the vector (0) and raster (1) views rebuilds the row list and its
        ' index mapping through TableListRefresh.
        TableListRefresh()
    End Sub

    Private Sub cmbList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbList.KeyUp
        Try
            If lstList.SelectedIndex > -1 Then
                ' Space or Delete clears the combo selection. That raises
                ' cmbList_SelectedIndexChanged, which stores an empty thematic map name for the
                ' selected row.
                If e.KeyCode = Keys.Space Or e.KeyCode = Keys.Delete Then
                    cmbList.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:cmbList_KeyUp", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmbList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbList.SelectedIndexChanged
        Try
            ' The target table is found through the row selected in lstList, not through the
            ' combo, since the combo is overlaid on that row.
            Dim structTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes(lstList.SelectedIndex))
            If cmbList.SelectedIndex = -1 Then
                ' An empty ThematicMapName means no thematic map is applied to the table.
                structTable.ThematicMapName = ""
            Else
                structTable.ThematicMapName = CStr(cmbList.SelectedItem)
            End If
            listTableNames(listOfDisplayedTableNamesIndexes(lstList.SelectedIndex)) = structTable

            ' The list is refreshed first so its drawn combo text shows the new name, then the
            ' canvas receives the list and redraws.
            Me.lstList.Refresh()
            Me.objCanvas.Tables = listTableNames
            PublicRedrawAll(0, Nothing)

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:cmbList_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Delete on a selected row asks for confirmation using a localized template formatted with the
    ''' table name. On Yes it removes the table from the canvas by name, rebuilds the row list and
    ''' redraws.
    ''' </summary>
    Private Sub lstList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstList.KeyUp
        Try
            If lstList.Items.Count > 0 Then
                If lstList.SelectedIndex > -1 Then
                    If e.KeyCode = Keys.Delete Then
                        If Not IsNothing(Me.objCanvas) Then
                            ' The element is read only for .Name, which the prompt and the
                            ' TableRemove call both use.
                            With listTableNames(listOfDisplayedTableNamesIndexes(lstList.SelectedIndex))
                                If MessageBox.Show(String.Format(UpdateLanguageOfItem("unEdFrmPlan.delete_table_from_plan"), .Name), UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
                                    Me.objCanvas.TableRemove(.Name)
                                    TableListRefresh()
                                    PublicRedrawAll(0, Nothing)
                                End If
                            End With
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:lstList_KeyUp", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstList_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstList.MouseHover
        lstList.Focus()
        lstList.Invalidate()
    End Sub

    Private Sub lstList_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstList.DragOver
        ' Any drag over the list is accepted as a move. The actual reordering happens in
        ' lstList_DragDrop.
        e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Reorders tables by moving the selected row's table in listTableNames to the slot of the drop
    ''' row. Example: the list is [A,B,C,D,E,F] with rows A(0), C(2), F(5); dropping row 0 on row 2
    ''' removes A, leaving [B,C,D,E,F], and then inserts A at index 5, giving [B,C,D,E,F,A].
    ''' </summary>
    Private Sub lstList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstList.DragDrop
        Dim p As Point = lstList.PointToClient(New Point(e.X, e.Y))
        Dim targetIndex As Integer = lstList.IndexFromPoint(p)

        ' A drop below the last item, or outside any item, is treated as a drop on the last row.
        If targetIndex < 0 OrElse targetIndex > lstList.Items.Count - 1 Then
            targetIndex = lstList.Items.Count - 1
        End If

        If lstList.SelectedIndex <> targetIndex Then
            Dim table As structCanvasTable = listTableNames(Me.listOfDisplayedTableNamesIndexes(lstList.SelectedIndex))
            listTableNames.RemoveAt(listOfDisplayedTableNamesIndexes(lstList.SelectedIndex))
            listTableNames.Insert(listOfDisplayedTableNamesIndexes(targetIndex), table)

            ' The rows are rebuilt first so the displayed index mapping follows the new order,
            ' then the canvas receives the reordered list.
            TableListRefresh()
            Me.objCanvas.Tables = listTableNames
            PublicRedrawAll(0, Nothing)
        End If
    End Sub

    Private Sub lstList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstList.MouseDown
        Try
            If (lstList.SelectedIndex < 0) Then Exit Sub

            If e.Button = MouseButtons.Left Then
                ' A drag starts only on a Shift+left press, so plain clicks still reach the
                ' checkbox hit test in lstList_MouseUp.
                If My.Computer.Keyboard.ShiftKeyDown Then
                    lstList.DoDragDrop(lstList.SelectedItem, DragDropEffects.Move)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:lstList_MouseDown", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Hit-tests a left click against the layout drawn by lstList_DrawItem: a caption line, then a
    ''' row of 15-px checkboxes, with a thematic combo at the lower right. The overlaid combo is
    ''' hidden first, so it shows only when this click reopens it.
    ''' </summary>
    Private Sub lstList_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstList.MouseUp
        If e.Button = MouseButtons.Left Then
            cmbList.Visible = False

            Try
                Dim bRedraw As Boolean = False
                Dim col_iHeight As Integer
                Dim col_iTopIndex As Integer
                Dim structTable As structCanvasTable
                Dim CForm As ColorDialog

                If lstList.Items.Count > 0 Then
                    If lstList.SelectedIndex > -1 Then

                        col_iHeight = lstList.ItemHeight
                        If lstList.Text.Length > 0 Then

                            ' CInt rounds to the nearest whole number, so a result rounded up is
                            ' stepped back one. With ItemHeight 36 and Y=60, 60/36 is 1.67, which
                            ' rounds to 2; since 72 > 60 the row becomes 1.
                            col_iTopIndex = CInt(e.Location.Y / col_iHeight)
                            If col_iTopIndex * col_iHeight > e.Location.Y Then
                                col_iTopIndex = col_iTopIndex - 1
                            End If

                            If ((col_iTopIndex > -1) And (col_iTopIndex < listOfDisplayedTableNamesIndexes.Count)) Then
                                ' col_iHeight is reused as the Y offset inside the clicked row:
                                ' with the values above it is 60 − 36 = 24.
                                col_iHeight = e.Location.Y - col_iTopIndex * col_iHeight

                                ' Only clicks in the lower band of a row are handled. With
                                ' ItemHeight 36 and a combo height of 21, the band is 12 < offset
                                ' < 36, which holds the checkbox line and the combo.
                                If (lstList.ItemHeight - 3 - cmbList.Height) < col_iHeight And col_iHeight < lstList.ItemHeight Then
                                    ' The visible row is shifted by lstList.TopIndex to get the
                                    ' scrolled row, then mapped to the table's index in
                                    ' listTableNames.
                                    structTable = listTableNames(listOfDisplayedTableNamesIndexes(col_iTopIndex + lstList.TopIndex))

                                    If 105 < e.Location.X Then
                                        'click on cmbList area
                                        If 0 < objThematicMaps.Count Then
                                            ' The combo is refilled with the names of those
                                            ' thematic maps whose src_table equals this table's
                                            ' name. bRedraw doubles as the found flag, so the
                                            ' combo opens only if at least one map matched.
                                            cmbList.Items.Clear()

                                            For i As Integer = 0 To objThematicMaps.Count - 1
                                                If String.Equals(objThematicMaps(i).src_table, structTable.Name) Then
                                                    cmbList.Items.Add(objThematicMaps(i).name)
                                                    bRedraw = True
                                                End If
                                            Next

                                            If structTable.ThematicMapName.Length > 0 Then
                                                ' IndexOf gives −1 if the stored name is no longer
                                                ' offered. Assigning SelectedIndex can raise
                                                ' cmbList_SelectedIndexChanged, which writes the
                                                ' name back to the selected row and redraws.
                                                cmbList.SelectedIndex = cmbList.Items.IndexOf(structTable.ThematicMapName)
                                            End If

                                            If bRedraw Then
                                                cmbList.Left = lstList.Left + 105 + 1
                                                ' Aligns the real combo to the bottom of the
                                                ' selected row. With SelectedIndex 3, TopIndex 1,
                                                ' ItemHeight 36 and a combo height of 21, the top is
                                                ' lstList.Top + 3·36 − 21 − 2 = lstList.Top + 85.
                                                cmbList.Top = lstList.Top + (lstList.SelectedIndex - lstList.TopIndex + 1) * lstList.ItemHeight - cmbList.Height - 2
                                                cmbList.Visible = True
                                                cmbList.BringToFront()
                                            End If
                                        End If

                                    ElseIf 16 < col_iHeight Then
                                        'click on checkboxes
                                        If 5 < e.Location.X And e.Location.X < 21 Then
                                            ' Checkbox clicks count only when the offset exceeds
                                            ' 16 px, below the caption line.
                                            structTable.Show = Not structTable.Show
                                            bRedraw = True

                                        ElseIf 25 < e.Location.X And e.Location.X < 41 Then
                                            structTable.SnapMouse = Not structTable.SnapMouse
                                            bRedraw = True

                                        ElseIf 45 < e.Location.X And e.Location.X < 61 Then

                                            ' Vector tables and grids toggle vertex drawing. For
                                            ' rasters the same slot holds a colour swatch, and
                                            ' ThematicMapName carries that raster's colour rather
                                            ' than a map name.
                                            If objTables.ContainsKey(structTable.Name) Or objGrids.ContainsKey(structTable.Name) Then
                                                structTable.DrawVertexes = Not structTable.DrawVertexes
                                                bRedraw = True

                                            ElseIf objRasters.ContainsKey(structTable.Name) Then
                                                CForm = New ColorDialog

                                                ' The stored colour is either an ARGB integer in
                                                ' text or a colour name. The dialog starts from
                                                ' whichever one it holds.
                                                If IsNumeric(structTable.ThematicMapName) Then
                                                    CForm.Color = Color.FromArgb(CInt(structTable.ThematicMapName))
                                                Else
                                                    CForm.Color = Color.FromName(structTable.ThematicMapName)
                                                End If
                                                If CForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                                                    ' Stored as the signed ARGB integer in text: an
                                                    ' opaque red gives "-65536".
                                                    structTable.ThematicMapName = CForm.Color.ToArgb.ToString
                                                    bRedraw = True

                                                End If
                                            End If

                                        ElseIf 65 < e.Location.X And e.Location.X < 81 Then
                                            'click on FeaturesDefaults
                                            If Not IsSystemFeatureTable(structTable.Name) Then
                                                ' System feature tables never toggle DrawAsDefault,
                                                ' matching lstList_DrawItem, which draws no box for
                                                ' them.
                                                structTable.DrawAsDefault = Not structTable.DrawAsDefault
                                                bRedraw = True
                                            End If

                                        ElseIf 85 < e.Location.X And e.Location.X < 101 Then
                                            'click on ArrowDirection
                                            structTable.DrawDirectionArrow = Not structTable.DrawDirectionArrow
                                            bRedraw = True
                                        End If
                                    End If
                                    ' The copy is stored back at the same mapped index whether or
                                    ' not a field changed.
                                    listTableNames(listOfDisplayedTableNamesIndexes(col_iTopIndex + lstList.TopIndex)) = structTable
                                End If
                            End If
                        End If
                    End If
                End If

                If bRedraw Then
                    Me.lstList.Refresh()
                    Me.objCanvas.Tables = listTableNames
                    PublicRedrawAll(0, Nothing)
                End If

            Catch ex As Exception
                GlobalWriteError("unEdFrmPlan:lstList_MouseUp", ex, "", "unEd")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Owner-draws one table row: a white inner box, a caption, and a line of 15×15 sprite
    ''' checkboxes at X+5, 25, 45, 65 and 85, placed at Top + caption height + 2. Vector tables also
    ''' get a drawn combo for their thematic map, and rasters get a colour swatch at the 45 slot.
    ''' </summary>
    Private Sub lstList_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        If e.Index < 0 Then Exit Sub

        Try
            ' Draw the background
            Dim ctlListBox As ListBox
            Dim rF As RectangleF
            Dim sF As SizeF
            Dim sTextFormat As StringFormat
            Dim rSourceBitmap As Point
            Dim rSourceBitmapRegion As RectangleF

            e.DrawBackground()

            'test for default
            If ((e.State And (DrawItemState.Focus Or DrawItemState.Default Or DrawItemState.Selected)) <> 0) Then
                e.DrawFocusRectangle()
            End If

            rF = e.Bounds
            ' Shrinking by one pixel on each side keeps the focus rectangle drawn above visible
            ' around the white fill.
            rF.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, rF)

            ctlListBox = DirectCast(sender, ListBox)

            Dim col_sText As String = CStr(lstList.Items(e.Index))
            If 0 < col_sText.Length Then
                ' A 9-pixel regular font is used for the caption; it is disposed at the end of the
                ' row.
                Dim font As New Font(Me.Font.Name, 9, FontStyle.Regular, GraphicsUnit.Pixel)
                sF = e.Graphics.MeasureString(col_sText, font)

                rF = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + sF.Height)
                ' The caption of the topmost visible row is narrowed by 15 px; the ellipsis
                ' trimming below shortens any text that no longer fits.
                If e.Index = lstList.TopIndex Then rF.Width -= 15

                sTextFormat = New StringFormat
                sTextFormat.Trimming = StringTrimming.EllipsisCharacter
                sTextFormat.LineAlignment = StringAlignment.Center

                If objGrids.ContainsKey(col_sText) Then
                    ' Grids are captioned with the localized grid label followed by the name in
                    ' brackets. Feature tables show "Description [name]" only when the description
                    ' differs from the name.
                    col_sText = String.Format("{0} [{1}]", UpdateLanguageOfItem("names.layout_grid"), col_sText)
                ElseIf objTables.ContainsKey(col_sText) Then
                    If Not String.Equals(objTables(col_sText).Description, col_sText) Then col_sText = String.Format("{0} [{1}]", objTables(col_sText).Description, col_sText)
                End If

                e.Graphics.DrawString(col_sText, font, Brushes.Black, rF, sTextFormat)

                ' e.Index is a visible row and is mapped through listOfDisplayedTableNamesIndexes
                ' to reach the table's settings.
                Dim structTable As unEdDeclare.structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes(e.Index))

                ' The show checkbox is drawn for every row. The snap, vertex, default and arrow
                ' boxes below are drawn only for names found in objTables.
                If structTable.Show Then
                    rSourceBitmap = dBmpPublic.Item("check_small1")
                Else
                    rSourceBitmap = dBmpPublic.Item("check_small2")
                End If
                rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 5, e.Bounds.Top + sF.Height + 2, rSourceBitmapRegion, GraphicsUnit.Pixel)

                If objTables.ContainsKey(structTable.Name) Then

                    If structTable.SnapMouse Then
                        rSourceBitmap = dBmpPublic.Item("check_small1")
                    Else
                        rSourceBitmap = dBmpPublic.Item("check_small2")
                    End If
                    rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                    e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 25, e.Bounds.Top + sF.Height + 2, rSourceBitmapRegion, GraphicsUnit.Pixel)

                    If structTable.DrawVertexes Then
                        rSourceBitmap = dBmpPublic.Item("check_small1")
                    Else
                        rSourceBitmap = dBmpPublic.Item("check_small2")
                    End If
                    rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                    e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 45, e.Bounds.Top + sF.Height + 2, rSourceBitmapRegion, GraphicsUnit.Pixel)

                    If Not IsSystemFeatureTable(listTableNames(listOfDisplayedTableNamesIndexes(e.Index)).Name) Then
                        If structTable.DrawAsDefault Then
                            rSourceBitmap = dBmpPublic.Item("check_small1")
                        Else
                            rSourceBitmap = dBmpPublic.Item("check_small2")
                        End If
                        rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                        e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 65, e.Bounds.Top + sF.Height + 2, rSourceBitmapRegion, GraphicsUnit.Pixel)
                    End If


                    ' The direction arrow checkbox is drawn only for Region feature tables.
                    If objTables.Item(structTable.Name).FeatureType = TypeLib.enumFeatureType.Region Then
                        If structTable.DrawDirectionArrow Then
                            rSourceBitmap = dBmpPublic.Item("check_small1")
                        Else
                            rSourceBitmap = dBmpPublic.Item("check_small2")
                        End If
                        rSourceBitmapRegion = RectangleF.FromLTRB(rSourceBitmap.X, rSourceBitmap.Y, rSourceBitmap.X + 15, rSourceBitmap.Y + 15)
                        e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left + 85, e.Bounds.Top + sF.Height + 2, rSourceBitmapRegion, GraphicsUnit.Pixel)

                    End If


                    'draw cmbList
                    If 0 < objThematicMaps.Count Then
                        For i As Integer = 0 To objThematicMaps.Count - 1
                            If String.Equals(objThematicMaps(i).src_table, structTable.Name) Then

                                ' A look-alike combo is painted for the first thematic map whose
                                ' src_table matches. Its outline and a 15-px grey button span from
                                ' Left+105 to Right−5, ending 4 px above the row bottom.
                                rF = RectangleF.FromLTRB(e.Bounds.Left + 105, e.Bounds.Bottom - 3 - cmbList.Height, e.Bounds.Right - 5, e.Bounds.Bottom - 4)
                                e.Graphics.DrawRectangle(Pens.DarkGray, rF.X, rF.Y, rF.Width, rF.Height)
                                e.Graphics.FillRectangle(Brushes.LightGray, rF.Right - 15, rF.Top, 15, rF.Height)
                                e.Graphics.DrawRectangle(Pens.DarkGray, rF.Right - 15, rF.Top, 15, rF.Height)

                                ' The real cmbList is resized to the painted box, so when
                                ' lstList_MouseUp overlays it the two line up.
                                If cmbList.Width <> rF.Width + 1 Then cmbList.Width = CInt(rF.Width + 1)

                                If structTable.ThematicMapName.Length > 0 Then
                                    ' The offset nudges the map name 2 px right and 1 px down
                                    ' inside the box, and the next line restores rF.
                                    rF.Offset(2, 1)
                                    e.Graphics.DrawString(structTable.ThematicMapName, Me.Font, Brushes.Black, rF, sTextFormat)
                                    rF.Offset(-2, -1)
                                End If
                                ' Only one combo is painted per row, however many thematic maps
                                ' match the table.
                                Exit For
                            End If
                        Next
                    End If

                ElseIf objRasters.ContainsKey(structTable.Name) Then

                    Dim col_ColorRasterStyle As Color = Color.Black

                    If 0 < structTable.ThematicMapName.Length Then
                        ' "0" is mapped to opaque black explicitly, since Color.FromArgb(0) would
                        ' yield a fully transparent colour.
                        If structTable.ThematicMapName = "0" Then
                            col_ColorRasterStyle = Color.Black
                        ElseIf IsNumeric(structTable.ThematicMapName) Then
                            col_ColorRasterStyle = Color.FromArgb(CInt(structTable.ThematicMapName))
                        Else
                            col_ColorRasterStyle = Color.FromName(structTable.ThematicMapName)
                        End If
                    Else
                        'create default color
                        Dim structDefaultTable As structCanvasTable = listTableNames(listOfDisplayedTableNamesIndexes(e.Index))
                        ' A raster with no stored colour gets black's ARGB (−16777216) written
                        ' into listTableNames during painting. The canvas receives it only with
                        ' the next assignment to objCanvas.Tables.
                        structDefaultTable.ThematicMapName = col_ColorRasterStyle.ToArgb.ToString
                        listTableNames(listOfDisplayedTableNamesIndexes(e.Index)) = structDefaultTable

                    End If

                    ' A 9×9 swatch inset 3 px into the 15-px slot at X+45, the slot that opens the
                    ' colour dialog on click.
                    rF = RectangleF.FromLTRB(e.Bounds.Left + 45 + 3, e.Bounds.Top + sF.Height + 2 + 3, e.Bounds.Left + 45 + 3 + 9, e.Bounds.Top + sF.Height + 2 + 3 + 9)
                    Using brushRasterStyle As New SolidBrush(col_ColorRasterStyle)
                        e.Graphics.FillRectangle(brushRasterStyle, rF)
                    End Using

                End If
                structTable = Nothing
                ' The StringFormat and Font built for this row are disposed here. This point is
                ' reached only when the caption is non-empty, which is also the only case that
                ' creates them.
                sTextFormat.Dispose()
                font.Dispose()
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmPlan:lstList_DrawItem", ex, "", "unEd")
        End Try
    End Sub

#End Region


#Region " ----------------------------------------------------------------------------- PICTURE BOX MOUSE EVENTS "

    Private Sub picPic_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picPic.MouseHover
        ' Focus gives the drawing surface keyboard focus when the pointer rests on it, and
        ' Invalidate schedules its repaint.
        picPic.Focus()
        picPic.Invalidate()

    End Sub

    Private Sub picPic_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPic.MouseDown
        ' Mouse presses reach the canvas only once objCanvas exists; before that they are ignored.
        If objCanvas IsNot Nothing Then
            objCanvas.MouseDown(picPic, e)
        End If
    End Sub

    Private Sub picPic_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picPic.MouseEnter
    End Sub

#End Region

End Class
