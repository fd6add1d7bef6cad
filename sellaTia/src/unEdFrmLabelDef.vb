''' <summary>
''' Edits the label definitions that turn the features of one source table into a text annotation
''' table, and builds or refreshes that annotation table. SetTableName stores the source table and
''' calls PrepareDialogForDisplaying, which lists the matching entries of objLabelDefinition.
''' Selecting an entry copies it into sLD and into the editors. The save, create and update commands
''' all run SaveLabelDefData first, which reads the editors back through FillLabelDefStructure,
''' stores the result in objLabelDefinition and renames the target table where needed.
''' FillAnnotationTable then walks the source features, and FillAnnotationForOneFeature evaluates
''' the label expression, places each text and links it back to its source feature so later updates
''' can find it.
''' </summary>
Friend Class unEdFrmLabelDef
    ''' <summary>
    ''' Source table set by SetTableName. Every list rebuild filters on it, every new definition
    ''' takes it as source_table, and objTables must hold it.
    ''' </summary>
    Private mTableName As String = ""
    ''' <summary>
    ''' When not empty, the list shows only the first definition whose target_table equals this
    ''' name. It follows the target table when a save renames it.
    ''' </summary>
    Private mOnlyLabel As String = ""
    ''' <summary>
    ''' Working copy of the selected definition. It is filled from the list on selection,
    ''' overwritten from the editors by FillLabelDefStructure, and read by the annotation builders.
    ''' </summary>
    Private sLD As structLabelDef

    Private hlp As HelpProvider

    Public Sub New()
        InitializeComponent()
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmLabelDef_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Localizes the form and its context menu before first display.
        Call UpdateLanguageOfForm(Me)
        Call UpdateControl(Me.Name, CType(ContextMenuStrip1, Control))
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dialogresult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstList_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        ' Index is -1 when there is no item to draw.
        If e.Index < 0 Then Exit Sub

        Try
            ' Items hold structLabelDef values, added by PrepareDialogForDisplaying and
            ' ctxNew_Click.
            Dim vLabelDef As structLabelDef = lstList.Items.Item(e.Index)

            e.DrawBackground()

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.DrawFocusRectangle()
            End If

            Dim bounds As RectangleF = e.Bounds
            ' Shrinks the area by one pixel per side so the row fill leaves a margin around it.
            bounds.Inflate(-1, -1)

            ' Alternating row shading: odd rows are white, even rows (the first row included) are
            ' light gray.
            If e.Index Mod 2 <> 0 Then
                e.Graphics.FillRectangle(Brushes.White, bounds)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, bounds)
            End If

            Dim strText As String = vLabelDef.description
            If strText.Length > 0 Then
                Dim lblSize As SizeF = e.Graphics.MeasureString(strText, Font)
                ' Text area spans the row with 5 px side margins and a 2 px top margin, one
                ' measured line tall.
                bounds = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + lblSize.Height)

                ' The top visible row gives up 15 px on the right; ellipsis trimming cuts longer
                ' descriptions at that edge.
                If e.Index = lstList.TopIndex Then
                    bounds.Width -= 15
                End If

                Using sf As New StringFormat
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    e.Graphics.DrawString(strText, Font, Brushes.Black, bounds, sf)
                End Using
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so one bad item does not stop the rest of the
            ' list from painting.
            GlobalWriteError("unEdFrmLabelDef:lstList_DrawItem", ex)
        End Try
    End Sub

    Private Sub lstList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lstList.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click opens ContextMenuStrip1 at the pointer position inside the list.
            ContextMenuStrip1.Show(lstList, e.Location)
        End If
    End Sub

    Private Sub lstList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lstList.SelectedIndexChanged
        Try
            ' Only a real selection loads. A -1 index, as after the list is cleared, leaves the
            ' editors as PrepareDialogForDisplaying reset them.
            If lstList.SelectedIndex > -1 Then
                sLD = lstList.SelectedItem

                With sLD
                    txtDescription.Text = .description
                    rabNew.Checked = True
                    txtExisting.Text = ""
                    ' Defaults to new-table mode showing the stored target name. It switches to
                    ' existing mode only when that name is already a loaded table of text feature
                    ' type.
                    txtNew.Text = .target_table
                    If .target_table.Length > 0 Then
                        If objTables.ContainsKey(.target_table) AndAlso objTables(.target_table).FeatureType = Global.sellaTia.TypeLib.enumFeatureType.enumText Then
                            rabExisting.Checked = True
                            txtExisting.Text = .target_table
                            txtNew.Text = ""
                        End If
                    Else
                        ' With no stored target name, a name is generated from the source table,
                        ' the localized label word and a 14-digit yyyyMMddHHmmss timestamp, the
                        ' same pattern FillLabelDefStructure uses.
                        txtNew.Text = IIf(.target_table.Length < 1, .source_table & UpdateLanguageOfItem("unEdFrmLabelDef.label") & Now.ToString("yyyyMMddHHmmss"), .target_table)
                    End If

                    txtValue.Text = .target_value

                    ' Rebuilds the style flags from the stored font. For example, Bold and
                    ' Underline give Regular Or Bold Or Underline.
                    Dim font_style As New FontStyle
                    font_style = FontStyle.Regular
                    If .Font.Bold Then font_style = font_style Or FontStyle.Bold
                    If .Font.Italic Then font_style = font_style Or FontStyle.Italic
                    If .Font.Underline Then font_style = font_style Or FontStyle.Underline
                    If .Font.Strikeout Then font_style = font_style Or FontStyle.Strikeout

                    ' The preview labels use fixed pixel sizes of 12 and 16. The real text size is
                    ' held only in numTextSymbolSize and is saved from there.
                    Dim font As New Font(.Font.Name, 12, font_style, GraphicsUnit.Pixel)
                    lblFont.Font = font
                    lblFont.Text = font.Name
                    lblFont.ForeColor = Drawing.Color.FromArgb(.Font.Color.Alpha, .Font.Color.Red, .Font.Color.Green, .Font.Color.Blue)

                    font = New Font(.Font.Name, 16, font_style, GraphicsUnit.Pixel)
                    lblAligment.Font = font

                    numTextSymbolSize.Value = .Font.Size
                    numFontOrientation.Value = .Font.Orientation
                    ' Maps the stored alignment to the preview: LineAlignment Near shows as Bottom
                    ' and Far as Top; Alignment Near shows as Right and Far as Left.
                    ' FillLabelDefStructure applies the exact inverse, so loading and then saving
                    ' keeps the stored values.
                    If .Font.LineAlignment = StringAlignment.Near Then
                        If .Font.Alignment = StringAlignment.Near Then
                            lblAligment.TextAlign = ContentAlignment.BottomRight
                        ElseIf .Font.Alignment = StringAlignment.Center Then
                            lblAligment.TextAlign = ContentAlignment.BottomCenter
                        ElseIf .Font.Alignment = StringAlignment.Far Then
                            lblAligment.TextAlign = ContentAlignment.BottomLeft
                        End If
                    ElseIf .Font.LineAlignment = StringAlignment.Center Then
                        If .Font.Alignment = StringAlignment.Near Then
                            lblAligment.TextAlign = ContentAlignment.MiddleRight
                        ElseIf .Font.Alignment = StringAlignment.Center Then
                            lblAligment.TextAlign = ContentAlignment.MiddleCenter
                        ElseIf .Font.Alignment = StringAlignment.Far Then
                            lblAligment.TextAlign = ContentAlignment.MiddleLeft
                        End If
                    ElseIf .Font.LineAlignment = StringAlignment.Far Then
                        If .Font.Alignment = StringAlignment.Near Then
                            lblAligment.TextAlign = ContentAlignment.TopRight
                        ElseIf .Font.Alignment = StringAlignment.Center Then
                            lblAligment.TextAlign = ContentAlignment.TopCenter
                        ElseIf .Font.Alignment = StringAlignment.Far Then
                            lblAligment.TextAlign = ContentAlignment.TopLeft
                        End If
                    End If

                    txtOffsetX.Text = .offset.X.ToString
                    txtOffsetY.Text = .offset.Y.ToString
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:lstList_SelectedIndexChanged", ex)
        End Try
    End Sub

    Private Sub cmbSourceColumn_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbSourceColumn.SelectedIndexChanged
        Try
            ' Entries with empty text are skipped, so picking one inserts nothing.
            If cmbSourceColumn.SelectedIndex > -1 AndAlso cmbSourceColumn.Items(cmbSourceColumn.SelectedIndex).ToString.Length > 0 Then
                Dim strValue As String = txtValue.Text
                ' Inserts the column name in brackets at the caret, the same bracket form as the
                ' default [UNEDID] expression handed to unEdParser. For example, text "ab" with
                ' the caret at 1 and column NAME gives "a[NAME]b".
                txtValue.Text = strValue.Substring(0, txtValue.SelectionStart) & "[" & cmbSourceColumn.Items(cmbSourceColumn.SelectedIndex).ToString & "]" & strValue.Substring(txtValue.SelectionStart)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:cmbSourceColumn_SelectedIndexChanged", ex)
        End Try
    End Sub

    Private Sub lblFont_Click(sender As Object, e As System.EventArgs) Handles lblFont.Click
        Using dlg As New FontDialog
            ' The dialog starts from the current preview font and color. On OK the chosen family
            ' and style are kept, the size is replaced by the fixed preview sizes, and the color
            ' goes to ForeColor, where FillLabelDefStructure reads it.
            dlg.Font = lblFont.Font
            dlg.Color = lblFont.ForeColor
            dlg.ShowColor = True
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim font As New Font(dlg.Font.FontFamily, 12, dlg.Font.Style, GraphicsUnit.Pixel)
                lblFont.Font = font
                lblFont.Text = font.Name
                lblFont.ForeColor = dlg.Color

                font = New Font(dlg.Font.FontFamily, 16, dlg.Font.Style, GraphicsUnit.Pixel)
                lblAligment.Font = font
            End If
        End Using
    End Sub

    Private Sub lblAligment_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblAligment.MouseUp
        ' The label works as a 3 by 3 picker. Coordinates below 20 pick left or top, 20 to 29 pick
        ' center or middle, and 30 or more pick right or bottom; a click at (25, 35) gives
        ' BottomCenter.
        If e.Location.X < 20 Then
            If e.Location.Y < 20 Then
                lblAligment.TextAlign = ContentAlignment.TopLeft
            ElseIf e.Location.Y < 30 Then
                lblAligment.TextAlign = ContentAlignment.MiddleLeft
            Else
                lblAligment.TextAlign = ContentAlignment.BottomLeft
            End If
        ElseIf e.Location.X < 30 Then
            If e.Location.Y < 20 Then
                lblAligment.TextAlign = ContentAlignment.TopCenter
            ElseIf e.Location.Y < 30 Then
                lblAligment.TextAlign = ContentAlignment.MiddleCenter
            Else
                lblAligment.TextAlign = ContentAlignment.BottomCenter
            End If
        Else
            If e.Location.Y < 20 Then
                lblAligment.TextAlign = ContentAlignment.TopRight
            ElseIf e.Location.Y < 30 Then
                lblAligment.TextAlign = ContentAlignment.MiddleRight
            Else
                lblAligment.TextAlign = ContentAlignment.BottomRight
            End If
        End If
    End Sub

    Private Sub rabExisting_CheckedChanged(sender As Object, e As System.EventArgs) Handles rabNew.CheckedChanged, rabExisting.CheckedChanged
        ' Handles both radio buttons, so only the text box of the checked mode can be edited.
        txtExisting.Enabled = rabExisting.Checked
        txtNew.Enabled = rabNew.Checked
    End Sub

    Private Sub mnuSave_Click(sender As Object, e As System.EventArgs) Handles mnuSave.Click
        Try
            ' Needs a selection because SaveLabelDefData works on sLD.
            If lstList.SelectedIndex > -1 Then
                ' The index is remembered because PrepareDialogForDisplaying clears the list and
                ' reselects the first item.
                Dim li As Integer = lstList.SelectedIndex
                Call SaveLabelDefData()
                Call PrepareDialogForDisplaying()
                Dim frmMain As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                frmMain.RefreshListOfData()
                ' Setting the index again fires SelectedIndexChanged, which reloads sLD and the
                ' editors from the rebuilt list.
                lstList.SelectedIndex = li
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:mnuSave_Click", ex)
        End Try
    End Sub

    Private Sub mnuCreate_Click(sender As Object, e As System.EventArgs) Handles mnuCreate.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If lstList.SelectedIndex > -1 Then
                With sLD
                    ' Requires a named source and target and a loaded source table. The definition
                    ' is saved first, so the target name checked below is the one just entered.
                    If .source_table.Length > 0 AndAlso .target_table.Length > 0 AndAlso objTables.ContainsKey(.source_table) Then
                        Call SaveLabelDefData()
                        If objTables.ContainsKey(.target_table) Then
                            ' An existing target table is not overwritten; the user is warned and
                            ' nothing is built.
                            MessageBox.Show(String.Format(UpdateLanguageOfItem("unEdFrmLabelDef.table_already_exist"), .target_table, vbNewLine), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            ' The new text table is created with the source table's DataSet passed
                            ' in. Its UNEDID column then becomes the primary key.
                            Call CreateNewTable(.target_table, objTables(.source_table).DataSet, Global.sellaTia.TypeLib.enumFeatureType.enumText)
                            Dim tableColumn(0) As DataColumn
                            tableColumn(0) = objTables(.target_table).DataTable.Columns("UNEDID")
                            objTables(.target_table).DataTable.PrimaryKey = tableColumn

                            ' Default arguments mean create mode: every annotation gets a freshly
                            ' computed position, the definition font and a zero style offset.
                            Call FillAnnotationTable()

                            Dim frmMain As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                            frmMain.RefreshListOfData()
                        End If
                    End If
                End With
            End If

            ' Runs after both branches, restoring the cursor and reloading the list at the same
            ' index.
            Me.Cursor = Cursors.Default
            Dim i As Integer = lstList.SelectedIndex
            Call PrepareDialogForDisplaying()
            lstList.SelectedIndex = i
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:mnuCreate_Click", ex)
        End Try
    End Sub

    Private Sub miUpdateJustLabel_Click(sender As Object, e As System.EventArgs) Handles miUpdateJustLabel.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If lstList.SelectedIndex > -1 Then
                With sLD
                    ' Same preconditions as creation. If the target table is not loaded, nothing
                    ' is rebuilt.
                    If .source_table.Length > 0 AndAlso .target_table.Length > 0 AndAlso objTables.ContainsKey(.source_table) Then
                        Call SaveLabelDefData()
                        If objTables.ContainsKey(.target_table) Then
                            ' Text-only update: existing annotations keep position, font and
                            ' orientation and only their text changes. An empty expression result
                            ' deletes the linked annotation.
                            Call FillAnnotationTable(True)

                            Dim frmMain As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                            frmMain.PublicRedrawAll()
                        End If
                    End If
                End With
            End If

            Me.Cursor = Cursors.Default
            Dim i As Integer = lstList.SelectedIndex
            Call PrepareDialogForDisplaying()
            lstList.SelectedIndex = i
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:miUpdateJustLabel_Click", ex)
        End Try
    End Sub

    Private Sub miUpdateIncludingCoor_Click(sender As Object, e As System.EventArgs) Handles miUpdateIncludingCoor.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If lstList.SelectedIndex > -1 Then
                With sLD
                    If .source_table.Length > 0 AndAlso .target_table.Length > 0 AndAlso objTables.ContainsKey(.source_table) Then
                        Call SaveLabelDefData()
                        If objTables.ContainsKey(.target_table) Then
                            ' Update with coordinates: positions are recomputed, and the angle is
                            ' recomputed too when the definition orientation is -1. The font is
                            ' not copied again.
                            Call FillAnnotationTable(True, True)

                            Dim frmMain As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                            frmMain.PublicRedrawAll()
                        End If
                    End If
                End With
            End If

            Me.Cursor = Cursors.Default
            Dim i As Integer = lstList.SelectedIndex
            Call PrepareDialogForDisplaying()
            lstList.SelectedIndex = i
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:miUpdateIncludingCoor_Click", ex)
        End Try
    End Sub

    Private Sub btnNew_Click(sender As Object, e As System.EventArgs) Handles btnNew.Click
        Try
            ' Both toolbar buttons reuse the context menu handlers.
            Call ctxNew_Click(sender, e)
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:btnNew_Click", ex)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click
        Try
            Call ctxDelete_Click(sender, e)
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:btnDelete_Click", ex)
        End Try
    End Sub

    Private Sub ctxNew_Click(sender As Object, e As System.EventArgs) Handles ctxNew.Click
        Try
            ' IsNew resets the description, the expression ([UNEDID]) and the new-table mode
            ' before the editors are read.
            Dim tmpLD As New structLabelDef
            Call FillLabelDefStructure(tmpLD, True)
            ' The entry exists only in the list. It joins objLabelDefinition when SaveLabelDefData
            ' does not find it there.
            lstList.Items.Add(tmpLD)
            ' Selecting the entry loads it into sLD and the editors through SelectedIndexChanged.
            lstList.SelectedIndex = lstList.Items.Count - 1
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:ctxNew_Click", ex)
        End Try
    End Sub

    Private Sub ctxDelete_Click(sender As Object, e As System.EventArgs) Handles ctxDelete.Click
        Try
            If lstList.Items.Count > 0 AndAlso lstList.SelectedIndex > -1 Then
                ' Removes only the definition; an annotation table already built from it stays in
                ' objTables. An unsaved entry is not in objLabelDefinition and simply disappears
                ' with the rebuild.
                If objLabelDefinition.IndexOf(sLD) > -1 Then objLabelDefinition.Remove(sLD)
                Call PrepareDialogForDisplaying()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:ctxDelete_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before the form is used, since every other method reads mTableName. objTables must
    ''' contain the table, because its Description is read here.
    ''' </summary>
    Public Sub SetTableName(ByVal strTableName As String, Optional ByVal OnlyLabel As String = "")
        mTableName = strTableName
        mOnlyLabel = OnlyLabel
        Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmLabelDef.def_for_table"), objTables(mTableName).Description)

        PrepareDialogForDisplaying()
    End Sub

    Private Function PrepareDialogForDisplaying() As Boolean
        Dim boolReturn As Boolean = False
        Try
            cmbSourceColumn.Items.Clear()
            ' Offers only columns usable in a text expression: byte array columns and
            ' auto-increment columns are left out.
            With objTables(mTableName).DataTable.Columns
                For i = 0 To .Count - 1
                    Dim boolAdd As Boolean = True
                    If String.Equals(.Item(i).DataType.FullName, "System.Byte[]") Then boolAdd = False
                    If .Item(i).AutoIncrement Then boolAdd = False
                    If boolAdd = True Then
                        cmbSourceColumn.Items.Add(.Item(i).ColumnName)
                    End If
                Next
            End With
            ' Set to -1 so the combo shows no pick and the next choice fires an insert, even when
            ' it is the first item.
            cmbSourceColumn.SelectedIndex = -1

            txtDescription.Text = ""
            rabNew.Checked = True
            txtExisting.Text = ""
            txtNew.Text = UpdateLanguageOfItem("unEdFrmLabelDef.new_annotation")
            txtValue.Text = ""
            ' The preview label keeps whatever font it has; only its text is reset to that font's
            ' name.
            lblFont.Text = lblFont.Font.Name
            txtOffsetX.Text = "0"
            txtOffsetY.Text = "0"

            ' Rebuilding from the global list keeps the list in step with objLabelDefinition after
            ' saves and deletes.
            lstList.Items.Clear()
            If objLabelDefinition.Count > 0 Then
                For i = 0 To objLabelDefinition.Count - 1
                    If String.Equals(objLabelDefinition(i).source_table, mTableName) Then
                        ' In single-label mode the loop stops at the first match, so at most one
                        ' entry is shown.
                        If mOnlyLabel.Length > 0 Then
                            If String.Equals(objLabelDefinition(i).target_table, mOnlyLabel) Then
                                lstList.Items.Add(objLabelDefinition(i))
                                Exit For
                            Else
                                Continue For
                            End If
                        Else
                            lstList.Items.Add(objLabelDefinition(i))
                        End If
                    End If
                Next

                ' Selecting the first entry fires SelectedIndexChanged, which fills sLD and the
                ' editors.
                If lstList.Items.Count > 0 Then lstList.SelectedIndex = 0
            End If

            grbTable.Text = objTables(mTableName).Description
            ' The create and update menus need at least one entry to act on.
            If lstList.Items.Count > 0 Then
                mnuCreate.Enabled = True
                mnuUpdate.Enabled = True
            Else
                mnuCreate.Enabled = False
                mnuUpdate.Enabled = False
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:PrepareDialogForDisplaying", ex)
        End Try

        Return boolReturn
    End Function

    Private Sub SaveLabelDefData()
        Try
            If lstList.SelectedIndex > -1 Then
                With sLD
                    ' The old name is kept so a rename of the target table can be detected after
                    ' the editors are read.
                    Dim old_table_name As String = sLD.target_table

                    ' Looked up before FillLabelDefStructure changes sLD, so the match is made
                    ' against the values as loaded. A result of -1 marks a new entry from
                    ' ctxNew_Click.
                    Dim i As Integer = objLabelDefinition.IndexOf(sLD)
                    Call FillLabelDefStructure(sLD, False)

                    If i = -1 Then
                        ' A new entry is appended and the list rebuilt. Reselecting it reloads sLD
                        ' through SelectedIndexChanged, so newLD is kept aside and assigned back.
                        objLabelDefinition.Add(sLD)
                        Dim newLD As structLabelDef = sLD
                        ' In single-label mode the filter follows the new target name; otherwise
                        ' the rebuilt list would not contain this entry.
                        If mOnlyLabel.Length > 0 Then mOnlyLabel = sLD.target_table
                        Call PrepareDialogForDisplaying()
                        lstList.SelectedIndex = lstList.Items.IndexOf(newLD)
                        sLD = newLD
                    Else
                        objLabelDefinition(i) = sLD
                    End If

                    Dim frmMain As unEdMDIForm = My.Application.OpenForms.Item("unEdMDIForm")
                    If Not String.Equals(old_table_name, sLD.target_table) Then
                        ' The table is renamed only when the old one exists and the new name is
                        ' free. It is removed and added again so its key in objTables matches its
                        ' new Name.
                        If objTables.ContainsKey(old_table_name) AndAlso Not objTables.ContainsKey(sLD.target_table) Then
                            Dim annotationTable As TypeLib.IFeatureTable = objTables.Item(old_table_name)
                            objTables.Remove(old_table_name)
                            annotationTable.Name = sLD.target_table
                            annotationTable.Description = sLD.description
                            objTables.Add(annotationTable.Name, DirectCast(annotationTable, clsFeatureTable))
                            If mOnlyLabel.Length > 0 Then mOnlyLabel = sLD.target_table
                        End If

                        ' Each open plan document that shows the old table swaps it for the new
                        ' name. The inner loop stops at the first match in each document.
                        If frmMain.dockPanel.DocumentsCount > 0 Then
                            For Each frm As unEdFrmPlan In frmMain.dockPanel.Documents.OfType(Of unEdFrmPlan)()
                                Dim listOfCanvasTables As List(Of structCanvasTable) = frm.GetListOfCanvasTables()
                                If listOfCanvasTables.Count > 0 Then
                                    For j = 0 To listOfCanvasTables.Count - 1
                                        If String.Equals(listOfCanvasTables.Item(j).Name, old_table_name) Then
                                            frm.TableRemove(old_table_name)
                                            frm.TableAdd(sLD.target_table, True, False, False, False, False)
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If

                    ' Keeps the annotation table's description equal to the definition's
                    ' description.
                    If objTables.ContainsKey(sLD.target_table) AndAlso Not String.Equals(objTables(sLD.target_table).Description, sLD.description) Then
                        objTables(sLD.target_table).Description = sLD.description
                    End If

                    ' The main window's list and drawing are refreshed on every save.
                    frmMain.RefreshListOfData()
                    frmMain.PublicRedrawAll()
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:SaveLabelDefData", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the editors into tmpLD, which is passed ByRef so the caller's variable receives the
    ''' values. With IsNew, the description, expression and mode are reset first, which also changes
    ''' the editors.
    ''' </summary>
    Private Sub FillLabelDefStructure(ByRef tmpLD As structLabelDef, Optional ByVal IsNew As Boolean = False)
        ' An empty description is replaced by the localized default and written back to the text
        ' box.
        If txtDescription.Text.Length < 1 OrElse IsNew Then txtDescription.Text = UpdateLanguageOfItem("unEdFrmLabelDef.new_annotation_def")
        tmpLD.description = txtDescription.Text
        tmpLD.source_table = mTableName
        If IsNew Then txtValue.Text = "[UNEDID]"
        tmpLD.target_value = txtValue.Text

        If IsNew Then rabNew.Checked = True
        ' Existing mode takes txtExisting as the name. New mode trims txtNew and turns spaces into
        ' underscores, so " my labels " becomes "my_labels". An empty name in either mode gets the
        ' generated source, label word and timestamp name.
        If rabExisting.Checked = True Then
            If txtExisting.Text.Length > 0 Then
                tmpLD.target_table = txtExisting.Text
            Else
                tmpLD.target_table = tmpLD.source_table & UpdateLanguageOfItem("unEdFrmLabelDef.label") & Now.ToString("yyyyMMddHHmmss")
            End If
        ElseIf rabNew.Checked = True Then
            txtNew.Text = txtNew.Text.Trim
            If txtNew.Text.Length > 0 Then
                If txtNew.Text.Contains(" ") Then txtNew.Text = txtNew.Text.Replace(" ", "_")
                tmpLD.target_table = txtNew.Text
            Else
                tmpLD.target_table = tmpLD.source_table & UpdateLanguageOfItem("unEdFrmLabelDef.label") & Now.ToString("yyyyMMddHHmmss")
            End If
        End If
        ' Spaces and colons are replaced again here, since neither the existing-mode name nor the
        ' localized label word is cleaned above. For example, "a:b c" becomes "a_b_c".
        If tmpLD.target_table.Contains(" ") Then tmpLD.target_table = tmpLD.target_table.Replace(" ", "_")
        If tmpLD.target_table.Contains(":") Then tmpLD.target_table = tmpLD.target_table.Replace(":", "_")

        ' Empty or non-numeric offsets become 0. Numeric text is converted on assignment, so "5"
        ' gives 5.
        If txtOffsetX.Text.Length > 0 Then
            If IsNumeric(txtOffsetX.Text) Then tmpLD.offset.X = txtOffsetX.Text Else tmpLD.offset.X = 0
        Else
            tmpLD.offset.X = 0
        End If

        If txtOffsetY.Text.Length > 0 Then
            If IsNumeric(txtOffsetY.Text) Then tmpLD.offset.Y = txtOffsetY.Text Else tmpLD.offset.Y = 0
        Else
            tmpLD.offset.Y = 0
        End If

        ' A definition without a font gets a new clsFont before its fields are set.
        If tmpLD.Font Is Nothing Then tmpLD.Font = New Style.clsFont
        tmpLD.Font.Name = lblFont.Font.Name
        tmpLD.Font.Bold = lblFont.Font.Bold
        tmpLD.Font.Italic = lblFont.Font.Italic
        tmpLD.Font.Strikeout = lblFont.Font.Strikeout
        tmpLD.Font.Underline = lblFont.Font.Underline
        tmpLD.Font.Color.SetColor(lblFont.ForeColor)

        ' An orientation of -1 is stored as is; FillAnnotationForOneFeature reads -1 as "take the
        ' angle from the geometry".
        tmpLD.Font.Orientation = numFontOrientation.Value
        tmpLD.Font.Size = numTextSymbolSize.Value

        ' Inverse of the mapping in lstList_SelectedIndexChanged: Bottom stores LineAlignment Near
        ' and Top stores Far; Left stores Alignment Far and Right stores Near. For example,
        ' TopLeft stores Far and Far.
        Select Case lblAligment.TextAlign
            Case ContentAlignment.BottomLeft
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.BottomCenter
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.BottomRight
                tmpLD.Font.LineAlignment = StringAlignment.Near
                tmpLD.Font.Alignment = StringAlignment.Near
            Case ContentAlignment.MiddleLeft
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.MiddleCenter
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.MiddleRight
                tmpLD.Font.LineAlignment = StringAlignment.Center
                tmpLD.Font.Alignment = StringAlignment.Near
            Case ContentAlignment.TopLeft
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Far
            Case ContentAlignment.TopCenter
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Center
            Case ContentAlignment.TopRight
                tmpLD.Font.LineAlignment = StringAlignment.Far
                tmpLD.Font.Alignment = StringAlignment.Near
        End Select
    End Sub

    ''' <summary>
    ''' Builds or refreshes annotations for the enabled source features. The defaults create new
    ''' annotations, boolUpdate reuses the linked ones, and boolUpdateCoor also recomputes their
    ''' positions. The target table must already be in objTables.
    ''' </summary>
    Private Sub FillAnnotationTable(Optional ByVal boolUpdate As Boolean = False, Optional ByVal boolUpdateCoor As Boolean = False)
        Dim g As New unEdServis
        g.StatusValue(UpdateLanguageOfItem("status.creating_annotation_table"))
        g.StartProgress()
        Cursor = Cursors.WaitCursor

        ' Global redrawing is stopped during the bulk change, and the Finally block clears the
        ' flag even when an error is raised here.
        bGlobalStopRedrawing = True

        Try
            With sLD
                objTables(.target_table).Description = .description

                Dim tmpTable As Data.DataTable = objTables(.source_table).DataTable
                ' Column names of the source table, handed to the parser to resolve bracketed
                ' names.
                Dim sColumns(tmpTable.Columns.Count - 1) As String
                For j = 0 To tmpTable.Columns.Count - 1
                    sColumns(j) = tmpTable.Columns(j).ColumnName
                Next
                Dim tt As TypeLib.IFeatureTable = objTables(.target_table)
                ' Each run replaces the target table's default style with a new text style
                ' carrying the definition font. New annotations copy this style.
                tt.DefaultStyle = CreateNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.enumText)
                DirectCast(tt.DefaultStyle, TypeLib.IGraphicObjectTextStyle).Font = .Font

                Dim int_percentage As Integer = 0
                Dim int_last_feature As Integer = objTables(.source_table).Features.Count - 1

                ' With chkSelectedOnly, only features that are both enabled and selected are
                ' labelled. The others are skipped but still counted for progress.
                If chkSelectedOnly.Checked Then
                    For i = 0 To int_last_feature
                        If objTables(.source_table).Features.Item(i).Enabled AndAlso objTables(.source_table).Features.Item(i).Selected Then
                            FillAnnotationForOneFeature(objTables(.source_table).Features.Item(i), sColumns, tt, i, boolUpdate, boolUpdateCoor)
                        End If

                        ' Percentage over all features. With 3 features and i = 0, 100 * (1 / 3) =
                        ' 33.3 is stored as 33, and the last feature gives 100. An empty table
                        ' skips the loop.
                        int_percentage = 100 * ((i + 1) / (int_last_feature + 1))
                        If Not g Is Nothing Then
                            Call g.ProgressValue(int_percentage)
                        End If
                    Next
                Else
                    For i = 0 To int_last_feature
                        If objTables(.source_table).Features.Item(i).Enabled Then
                            FillAnnotationForOneFeature(objTables(.source_table).Features.Item(i), sColumns, tt, i, boolUpdate, boolUpdateCoor)
                        End If

                        int_percentage = 100 * ((i + 1) / (int_last_feature + 1))
                        If Not g Is Nothing Then
                            Call g.ProgressValue(int_percentage)
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:FillAnnotationTable", ex)
        Finally
            bGlobalStopRedrawing = False

            g.EndProgress()
            g.ClearStatus()
            g = Nothing

            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Places or updates the text for one source feature. The expression is read from txtValue, not
    ''' sLD.target_value, so it reflects the editor at call time. The parser receives the feature's
    ''' row and its index.
    ''' </summary>
    Private Sub FillAnnotationForOneFeature(ByVal src_feature As TypeLib.IFeature, ByVal sColumns() As String, ByVal tt As TypeLib.IFeatureTable, ByVal index As Integer, Optional ByVal boolUpdate As Boolean = False, Optional ByVal boolUpdateCoor As Boolean = False)
        Try
            'vyhodnocujeme zadany retezec
            Dim parserExpression As New unEdParser
            Dim strValue As String = txtValue.Text.Trim
            strValue = parserExpression.ParseExpression(strValue, sColumns, src_feature.DataRow, sLD.source_table, index)

            'pokud je retezec prazdny a jsme v modu update, pak zmazeme anotaci
            If strValue.Length < 1 Then
                If boolUpdate Then
                    ' An annotation belongs to a source feature when its ToConnection holds that
                    ' feature's sellaTiaID and the source table name. Only the first match is
                    ' removed.
                    Dim target_feature = From fe As TypeLib.IFeature In tt.Features.AsEnumerable() Where String.Equals(fe.ToConnection.FeatureID, src_feature.sellaTiaID) AndAlso String.Equals(fe.ToConnection.FeatureTable, sLD.source_table) Select fe
                    If target_feature.Count > 0 Then
                        Dim target_index As Integer = target_feature(0).Index
                        tt.FeatureRemove(target_index)
                    End If
                End If
                Exit Sub
            End If

            'hledaneme cilovy feature
            Dim feature_txt As TypeLib.IFeature = Nothing
            ' In update mode the existing annotation is found the same way. When none is found, a
            ' new one is created below.
            If boolUpdate Then
                Dim target_feature = From fe As TypeLib.IFeature In tt.Features.AsEnumerable() Where String.Equals(fe.ToConnection.FeatureID, src_feature.sellaTiaID) AndAlso String.Equals(fe.ToConnection.FeatureTable, sLD.source_table) Select fe
                If target_feature.Count > 0 Then
                    feature_txt = target_feature(0)
                End If
            End If

            Dim style_txt As TypeLib.IGraphicObjectStyle = Nothing
            Dim vertexes As List(Of TypeLib.unEdPoint) = Nothing
            ' A value of -1 means no angle was found. The offset is then not applied, and a font
            ' orientation taken from here stays -1.
            Dim orientation As Double = -1

            'pokud je cilovy feature prazdny, anebo chceme updatovat i souradnice, pak musime spocitat nove hodnoty
            If feature_txt Is Nothing OrElse boolUpdateCoor Then
                vertexes = New List(Of TypeLib.unEdPoint)

                ' Line features place the text at the point PointOnPolylineFromDistance returns
                ' for 50, with the angle of the segment it reports in positionOnLine.
                If src_feature.GraphicObject.Type = Global.sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt Then
                    Dim positionOnLine As Integer = 0
                    vertexes.Add(PointOnPolylineFromDistance(src_feature.GraphicObject.Vertexes, 50, positionOnLine, True))
                    orientation = AngleOfLine(src_feature.GraphicObject.Vertexes, positionOnLine, True)
                ElseIf src_feature.GraphicObject.Type = Global.sellaTia.TypeLib.enumGraphicObjectType.Point Then
                    ' Point features use their own vertex and take the angle from the connected
                    ' edge features.
                    vertexes.Add(New TypeLib.unEdPoint(src_feature.GraphicObject.Vertex(0)))

                    Dim listConnectedFeatures As List(Of Global.sellaTia.TypeLib.IFeature) = GetListOfEdgeFeaturesConnectedToPointFeature(src_feature)
                    If Not listConnectedFeatures Is Nothing AndAlso listConnectedFeatures.Count > 0 Then
                        Dim positionOnLine As Integer = 0

                        Select Case listConnectedFeatures.Count
                            ' One edge: its angle plus 90. An edge at 30 gives 120, which the flip
                            ' below turns into 300.
                            Case 1
                                orientation = AngleOfLine(listConnectedFeatures.Item(0).GraphicObject.Vertexes, positionOnLine, True)
                                orientation += 90
                            Case 2
                                Dim orientation2 As Double = 0

                                ' Each branch covers one combination of which connection, To or
                                ' From, of the two edges refers to this feature. It picks the
                                ' vertex index, 0 or the last, at which AngleOfLine measures each
                                ' edge.
                                If listConnectedFeatures.Item(0).ToConnection.FeatureID.Equals(src_feature.sellaTiaID) AndAlso listConnectedFeatures.Item(1).FromConnection.FeatureID.Equals(src_feature.sellaTiaID) Then
                                    orientation = AngleOfLine(listConnectedFeatures.Item(0).GraphicObject.Vertexes, 0, False)
                                    orientation2 = AngleOfLine(listConnectedFeatures.Item(1).GraphicObject.Vertexes, 0, False)
                                ElseIf listConnectedFeatures.Item(0).FromConnection.FeatureID.Equals(src_feature.sellaTiaID) AndAlso listConnectedFeatures.Item(1).ToConnection.FeatureID.Equals(src_feature.sellaTiaID) Then
                                    orientation = AngleOfLine(listConnectedFeatures.Item(1).GraphicObject.Vertexes, 0, False)
                                    orientation2 = AngleOfLine(listConnectedFeatures.Item(0).GraphicObject.Vertexes, 0, False)
                                ElseIf listConnectedFeatures.Item(0).ToConnection.FeatureID.Equals(src_feature.sellaTiaID) AndAlso listConnectedFeatures.Item(1).ToConnection.FeatureID.Equals(src_feature.sellaTiaID) Then
                                    orientation = AngleOfLine(listConnectedFeatures.Item(0).GraphicObject.Vertexes, 0, False)
                                    orientation2 = AngleOfLine(listConnectedFeatures.Item(1).GraphicObject.Vertexes, listConnectedFeatures.Item(1).GraphicObject.Vertexes.Count - 1, False)
                                ElseIf listConnectedFeatures.Item(0).FromConnection.FeatureID.Equals(src_feature.sellaTiaID) AndAlso listConnectedFeatures.Item(1).FromConnection.FeatureID.Equals(src_feature.sellaTiaID) Then
                                    orientation = AngleOfLine(listConnectedFeatures.Item(0).GraphicObject.Vertexes, listConnectedFeatures.Item(0).GraphicObject.Vertexes.Count - 1, False)
                                    orientation2 = AngleOfLine(listConnectedFeatures.Item(1).GraphicObject.Vertexes, 0, False)
                                End If

                                ' Both angles are turned by 90, wrapped above 360, then averaged.
                                ' For example, 30 and 50 give 120 and 140, with a mean of 130,
                                ' which the flip below turns into 310.
                                orientation += 90
                                If orientation > 360 Then orientation -= 360
                                orientation2 += 90
                                If orientation2 > 360 Then orientation2 -= 360

                                orientation = (orientation + orientation2) / 2
                            Case Is > 2
                                ' Three or more edges give horizontal text, with angle 0.
                                orientation = 0
                        End Select
                        If orientation > 360 Then orientation -= 360
                        ' Angles strictly between 90 and 270 are turned by 180 so the text is not
                        ' upside down. For example, 200 becomes 380, which wraps to 20.
                        If orientation > 90 AndAlso orientation < 270 Then
                            orientation += 180
                            If orientation > 360 Then orientation -= 360
                        End If
                    End If
                Else
                    ' Other geometry types use the centroid and keep orientation -1, so no offset
                    ' shift is applied.
                    vertexes.Add(GetCentroidOfGraphicObject(src_feature.GraphicObject))
                End If

                If orientation <> -1 Then
                    ' Converts degrees to radians, so 90 becomes pi/2. The point is then moved by
                    ' sLD.offset relative to that direction.
                    Dim orientationRad As Double = (orientation * Math.PI) / 180
                    vertexes(0) = ShiftPointOverAndAlongVector(vertexes(0), sLD.offset, orientationRad)
                End If
            End If

            If feature_txt Is Nothing Then
                ' A new annotation is a text object at the computed position. It is added to the
                ' table, then linked back to the source through ToConnection, the link that update
                ' mode searches for.
                feature_txt = New clsFeature(New clsGraphicObject(TypeLib.enumGraphicObjectType.enumText, vertexes))
                tt.FeatureAdd(feature_txt)
                If Not feature_txt Is Nothing Then
                    feature_txt.ToConnection = New clsFeatureConnection(mTableName, src_feature.sellaTiaID)
                End If

                ' Its style starts as a copy of the table default, which carries the definition
                ' font set by FillAnnotationTable.
                style_txt = CreateNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.enumText)
                style_txt.Copy(tt.DefaultStyle)
            Else
                'pokud chceme prepocitat souradnice, pak prepocitame
                If boolUpdateCoor Then
                    ' Only coordinate updates move an existing annotation; text-only updates keep
                    ' its geometry and style.
                    SetValueOfGraphicObjectVertexes(vertexes, feature_txt)
                End If

                style_txt = feature_txt.Style
            End If

            With DirectCast(style_txt, TypeLib.IGraphicObjectTextStyle)
                ' The text is always set; the remaining style changes depend on the mode.
                .Text = strValue
                ' Create mode (both flags False) zeroes the style offset and copies the definition
                ' font. Update with coordinates only resets the angle, and only when the
                ' definition orientation is -1. A text-only update changes nothing else, so an
                ' annotation created in that mode keeps the table default style.
                If Not boolUpdate OrElse boolUpdateCoor = True Then
                    If boolUpdate = True AndAlso boolUpdateCoor = True Then
                        If sLD.Font.Orientation = -1 Then
                            .Font.Orientation = orientation
                        End If
                    ElseIf boolUpdate = False AndAlso boolUpdateCoor = False Then
                        .Offset = New PointF(0, 0)
                        .Font.Copy(sLD.Font)
                        If sLD.Font.Orientation = -1 Then
                            .Font.Orientation = orientation
                        End If
                    End If
                End If
            End With

            ' Assigned back so a newly created style reaches the new feature. For an existing
            ' feature it is the same style read above.
            feature_txt.Style = style_txt
        Catch ex As Exception
            GlobalWriteError("unEdFrmLabelDef:FillAnnotationForOneFeature", ex)
        End Try
    End Sub
End Class
