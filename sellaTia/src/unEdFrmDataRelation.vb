' Edits the links from columns of one table to columns of other tables, which are kept in the
' shared objDataRelations collection. Setting TableName titles the form and calls
' PrepareDialogForDisplaying. That call lists the other tables in cmbRelTable and this table's
' relations in lstList, then selects the first relation. Selecting a relation copies it into sDR
' and picks its related table, whose change handler refills the three column combos and restores
' the stored choices. A relation made with the context menu lives only in lstList until Apply
' writes sDR into objDataRelations, and Delete removes it from the collection and rebuilds the
' dialog.
Imports sellaTia.TypeLib

Friend Class unEdFrmDataRelation

#Region "standard form definition"
    ''' <summary>
    ''' Key into objTables for the table being edited. Most handlers index objTables with it, so
    ''' TableName must be set before the form is used.
    ''' </summary>
    Private mTableName As String = ""
    ''' <summary>
    ''' Working copy of the relation selected in lstList. lstList_SelectedIndexChanged loads it,
    ''' Apply overwrites its target fields from the combos, and Delete removes it from
    ''' objDataRelations.
    ''' </summary>
    Private sDR As structDataRelations
    Private hlp As System.Windows.Forms.HelpProvider

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    ''' <summary>
    ''' The setter does more than store the name. It also rebuilds both lists through
    ''' PrepareDialogForDisplaying, so assigning it again reloads the dialog from objDataRelations.
    ''' </summary>
    Public Property TableName() As String
        Get
            Return Me.mTableName
        End Get
        Set(ByVal Value As String)
            Me.mTableName = Value
            ' The localized title is a format string whose placeholder receives the table's
            ' description.
            Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmDataRelation.Text"), objTables(Me.mTableName).Description)

            PrepareDialogForDisplaying()
        End Set
    End Property
#End Region

    Private Sub unEdFrmDataRelation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, False)
        UpdateControl(Me.Name, Me.ContextMenuStrip1)
    End Sub

    ''' <summary>
    ''' Only the related table, related column, show column and order column are taken from the
    ''' dialog. The source table and source column stay as they were when the relation was created
    ''' in ctxNew_Click.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If Me.lstList.SelectedIndex > -1 Then
                ' The confirmation names the source column twice: by its name and by its caption
                ' from the edited table.
                If MessageBox.Show(String.Format(UpdateLanguageOfItem("unEdFrmDataRelation.prompt_save_data_relation"), Me.sDR.src_column, objTables(Me.mTableName).DataTable.Columns(Me.sDR.src_column).Caption), _
                                    UpdateLanguageOfItem("message.alert"), _
                                    MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' The lookup runs before the fields below are overwritten, so it searches with
                    ' the values the relation had when it was selected. A relation created in
                    ' ctxNew_Click has never been added to the collection, so it gives -1 and goes
                    ' down the Add path.
                    Dim index As Integer = objDataRelations.IndexOf(Me.sDR)
                    With Me.sDR
                        ' A combo with no selection stores an empty string rather than keeping the
                        ' old value. Clearing the related table therefore also clears the column
                        ' fields it controlled.
                        If Me.cmbRelTable.SelectedIndex > -1 Then
                            .rel_table = Me.cmbRelTable.SelectedItem.ToString
                        Else
                            .rel_table = ""
                        End If
                        If Me.cmbRelColumn.SelectedIndex > -1 Then
                            .rel_column = Me.cmbRelColumn.SelectedItem.ToString
                        Else
                            .rel_column = ""
                        End If
                        If Me.cmbShowColumn.SelectedIndex > -1 Then
                            .show_column = Me.cmbShowColumn.SelectedItem.ToString
                        Else
                            .show_column = ""
                        End If
                        If Me.cmbOrderColumn.SelectedIndex > -1 Then
                            .order_column = Me.cmbOrderColumn.SelectedItem.ToString
                        Else
                            .order_column = ""
                        End If
                    End With
                    ' PrepareDialogForDisplaying rebuilds lstList and selects row 0, so the added
                    ' relation is looked up in the rebuilt list and selected again.
                    If index = -1 Then
                        objDataRelations.Add(Me.sDR)
                        index = objDataRelations.Count - 1
                        PrepareDialogForDisplaying()
                        Me.lstList.SelectedIndex = Me.lstList.Items.IndexOf(objDataRelations(index))
                    Else
                        ' An existing relation is replaced in place in both the collection and the
                        ' visible list, so the list keeps its order and selection without a
                        ' rebuild.
                        objDataRelations(index) = Me.sDR
                        Me.lstList.Items(Me.lstList.SelectedIndex) = Me.sDR
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:cmdApply_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        If e.Index < 0 Then
            Exit Sub
        End If
        Try
            ' Each list item holds a whole relation and not a string. The text drawn below comes
            ' from its source column in the edited table.
            Dim sDR As structDataRelations = CType(Me.lstList.Items(e.Index), structDataRelations)
            e.DrawBackground()

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.DrawFocusRectangle()
            End If

            Dim rect As RectangleF = e.Bounds
            ' The fill is shrunk by one pixel on each side, so the focus rectangle drawn on the
            ' full bounds just above stays visible.
            rect.Inflate(-1, -1)

            ' Rows alternate colours by index: 0, 2 and 4 are light gray, while 1, 3 and 5 are
            ' white.
            If e.Index Mod 2 <> 0 Then
                e.Graphics.FillRectangle(Brushes.White, rect)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, rect)
            End If

            Dim txt As String = sDR.src_column & " (" & objTables(Me.mTableName).DataTable.Columns(sDR.src_column).DataType.ToString & ")"
            If txt.Length > 0 Then
                Dim sizeString As SizeF = e.Graphics.MeasureString(txt, Me.Font)
                ' Each row draws two text lines: the column name with its .NET type, then the
                ' column caption one text height lower. For bounds 200 pixels wide, the text box
                ' is 190 pixels wide, inset 5 pixels from each side.
                rect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + sizeString.Height)

                ' Only the row at the top of the visible area loses 15 more pixels of text width.
                ' With 200-pixel bounds, that row's text gets 175 pixels and ends with an ellipsis
                ' when it is longer.
                If e.Index = Me.lstList.TopIndex Then
                    rect.Width -= 15
                End If

                Using sf As New StringFormat
                    sf.Trimming = StringTrimming.EllipsisCharacter

                    e.Graphics.DrawString(txt, Me.Font, Brushes.Black, rect, sf)

                    txt = objTables(Me.mTableName).DataTable.Columns(sDR.src_column).Caption
                    rect.Offset(0, sizeString.Height)

                    e.Graphics.DrawString(txt, Me.Font, Brushes.Black, rect, sf)
                End Using
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:lstList_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstList.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click opens the menu holding ctxNew and ctxDelete at the pointer's position
            ' inside the list.
            Me.ContextMenuStrip1.Show(Me.lstList, e.Location)
        End If
    End Sub

    Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged
        Try
            If Me.lstList.SelectedIndex > -1 Then
                Me.sDR = CType(Me.lstList.SelectedItem, structDataRelations)
                ' The combo is reset to -1 first, so setting the stored table below counts as a
                ' change. Without the reset, two relations pointing at the same table would leave
                ' the column combos filled for the previous relation.
                Me.cmbRelTable.SelectedIndex = -1
                If Me.sDR.rel_table.Length > 0 Then
                    Me.cmbRelTable.SelectedIndex = Me.cmbRelTable.Items.IndexOf(Me.sDR.rel_table)
                Else
                    Me.cmbRelTable.SelectedIndex = -1
                End If
            Else
                Me.cmbRelTable.SelectedIndex = -1
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:lstList_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmbRelTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRelTable.SelectedIndexChanged
        Try
            ' All three column combos are emptied on every table change, including the change to
            ' -1. A relation with no related table therefore shows no column choices.
            Me.cmbRelColumn.Items.Clear()
            Me.cmbShowColumn.Items.Clear()
            Me.cmbOrderColumn.Items.Clear()

            If Me.cmbRelTable.SelectedIndex > -1 Then
                Dim columnsRef As DataColumnCollection = objTables(Me.cmbRelTable.SelectedItem.ToString).DataTable.Columns
                Dim src As structDataRelations
                Dim toAdd As Boolean, srcDataType As String
                For i As Integer = 0 To columnsRef.Count - 1
                    toAdd = True
                    ' Columns of type Byte[] are left out of all three combos. toAdd stays False
                    ' for them through both checks.
                    If String.Equals(columnsRef.Item(i).DataType.FullName, "System.Byte[]") Then
                        toAdd = False
                    End If

                    If toAdd Then
                        Me.cmbShowColumn.Items.Add(columnsRef.Item(i).ColumnName)
                        Me.cmbOrderColumn.Items.Add(columnsRef.Item(i).ColumnName)
                    End If

                    ' The related column must have exactly the same .NET type as the source
                    ' column; the show and order columns have no such limit. For example, with an
                    ' Int32 source column and related columns ID (Int32), Name (String) and Photo
                    ' (Byte[]), show and order get ID and Name, while the related column gets only
                    ' ID.
                    If Me.lstList.SelectedIndex > -1 Then
                        src = CType(Me.lstList.Items(Me.lstList.SelectedIndex), structDataRelations)
                        srcDataType = objTables(Me.mTableName).DataTable.Columns(src.src_column).DataType.ToString
                        If Not String.Equals(columnsRef.Item(i).DataType.FullName, srcDataType) Then
                            toAdd = False
                        End If
                    End If

                    If toAdd Then
                        Me.cmbRelColumn.Items.Add(columnsRef.Item(i).ColumnName)
                    End If
                Next

                ' With a relation selected, the stored column names are restored from the sDR
                ' field. A name that is no longer in the combo gives IndexOf -1, which leaves that
                ' combo empty.
                If objDataRelations.Count > 0 AndAlso Me.lstList.SelectedIndex > -1 Then
                    With sDR
                        Me.cmbRelColumn.SelectedIndex = Me.cmbRelColumn.Items.IndexOf(.rel_column)
                        Me.cmbShowColumn.SelectedIndex = Me.cmbShowColumn.Items.IndexOf(.show_column)
                        Me.cmbOrderColumn.SelectedIndex = Me.cmbOrderColumn.Items.IndexOf(.order_column)
                    End With
                Else
                    ' With no relation selected, each combo defaults to its first entry. The
                    ' related column combo is checked for emptiness first, because its type filter
                    ' can leave it empty.
                    If Me.cmbRelColumn.Items.Count > 0 Then
                        Me.cmbRelColumn.SelectedIndex = 0
                    End If
                    Me.cmbShowColumn.SelectedIndex = 0
                    Me.cmbOrderColumn.SelectedIndex = 0
                End If

                If Me.cmbRelTable.SelectedIndex > -1 Then
                    Me.lblRelTableDesc.Text = objTables(Me.cmbRelTable.SelectedItem.ToString).Description
                Else
                    Me.lblRelTableDesc.Text = ""
                End If
            Else
                Me.lblRelTableDesc.Text = ""
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:cmbRelTable_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmbRelColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRelColumn.SelectedIndexChanged
        Try
            If Me.cmbRelColumn.SelectedIndex > -1 Then
                ' This handler, and the show and order handlers below, show the caption of the
                ' picked column. They look the column up in the table currently chosen in
                ' cmbRelTable.
                Me.lblRelColumnDesc.Text = objTables(Me.cmbRelTable.SelectedItem.ToString).DataTable.Columns(Me.cmbRelColumn.SelectedItem.ToString).Caption
            Else
                Me.lblRelColumnDesc.Text = ""
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:cmbRelColumn_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub
    Private Sub cmbShowColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbShowColumn.SelectedIndexChanged
        Try
            If Me.cmbShowColumn.SelectedIndex > -1 Then
                Me.lblShowColumnDesc.Text = objTables(Me.cmbRelTable.SelectedItem.ToString).DataTable.Columns(Me.cmbShowColumn.SelectedItem.ToString).Caption
            Else
                Me.lblShowColumnDesc.Text = ""
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:cmbShowColumn_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmbOrderColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrderColumn.SelectedIndexChanged
        Try
            If Me.cmbOrderColumn.SelectedIndex > -1 Then
                Me.lblOrderColumnDesc.Text = objTables(Me.cmbRelTable.SelectedItem.ToString).DataTable.Columns(Me.cmbOrderColumn.SelectedItem.ToString).Caption
            Else
                Me.lblOrderColumnDesc.Text = ""
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:cmbOrderColumn_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ctxNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxNew.Click
        Try
            Dim frmList As New unEdFrmList
            frmList.Text = UpdateLanguageOfItem("unEdFrmDataRelation.select_source_column")
            ' unEdFrmList lists the fields of the edited table. The column chosen there becomes
            ' the source column of the new relation.
            frmList.ListAllFields(Me.mTableName, Nothing)
            frmList.ShowDialog()

            If frmList.DialogResult = Windows.Forms.DialogResult.OK Then
                If frmList.lstList.SelectedIndex > -1 Then
                    ' The new relation starts with empty target fields. It is added only to
                    ' lstList, so closing without Apply leaves objDataRelations unchanged.
                    Dim sDR As New structDataRelations
                    sDR.src_table = Me.mTableName
                    sDR.src_column = CStr(frmList.lstList.SelectedItem)
                    sDR.rel_table = ""
                    sDR.rel_column = ""
                    sDR.show_column = ""
                    sDR.order_column = ""

                    Me.lstList.Items.Add(sDR)
                    ' Selecting the new row runs lstList_SelectedIndexChanged, which loads it into
                    ' the sDR field before the related table is cleared.
                    Me.lstList.SelectedIndex = Me.lstList.Items.Count - 1
                    Me.cmbRelTable.SelectedIndex = -1
                End If
            End If

            frmList.Close()
            frmList.Dispose()
            frmList = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:ctxNew_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ctxDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxDelete.Click
        Try
            If Me.lstList.Items.Count > 0 AndAlso Me.lstList.SelectedIndex > -1 Then
                Dim msg As String = "-"
                ' The source column may no longer exist in the edited table. In that case the
                ' prompt shows "-" in place of its caption.
                If Not objTables(Me.mTableName).DataTable.Columns(Me.sDR.src_column) Is Nothing Then
                    msg = objTables(Me.mTableName).DataTable.Columns(Me.sDR.src_column).Caption
                End If
                msg = String.Format(UpdateLanguageOfItem("unEdFrmDataRelation.prompt_delete_data_relation"), Me.sDR.src_column, msg)
                If MessageBox.Show(msg, UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' An unapplied relation from ctxNew_Click is not in the collection. For that
                    ' relation, only the rebuild below removes it, because lstList is refilled
                    ' from objDataRelations alone.
                    If objDataRelations.IndexOf(Me.sDR) > -1 Then
                        objDataRelations.Remove(Me.sDR)
                    End If
                    PrepareDialogForDisplaying()
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:ctxDelete_Click", ex, "", "unEd")
        End Try
    End Sub

    Public Function PrepareDialogForDisplaying() As Boolean
        Dim Result As Boolean = False
        Try
            ' The table combo is refilled from objTables each time, using the dictionary keys.
            ' Those keys are what later handlers pass back into objTables.
            Me.cmbRelTable.Items.Clear()
            For Each t In objTables
                ' A table is never offered as a link to itself. Tables without features (code
                ' lists) are the usual related tables; the type library has no undefined type.
                If Not String.Equals(t.Value.Name, Me.mTableName) Then
                    Me.cmbRelTable.Items.Add(t.Key)
                End If
            Next
            Me.cmbRelTable.SelectedIndex = -1

            ' Any relation that exists only in lstList, from ctxNew_Click, is dropped here. The
            ' list is rebuilt solely from relations in objDataRelations whose source table is the
            ' edited table.
            Me.lstList.Items.Clear()

            If objDataRelations.Count > 0 Then
                For i As Integer = 0 To objDataRelations.Count - 1
                    If String.Equals(objDataRelations.Item(i).src_table, Me.mTableName) Then
                        Me.lstList.Items.Add(objDataRelations.Item(i))
                    End If
                Next
                If Me.lstList.Items.Count > 0 Then
                    ' Selecting row 0 runs lstList_SelectedIndexChanged. That handler loads the
                    ' first relation into sDR and fills the column combos for its related table.
                    Me.lstList.SelectedIndex = 0
                End If
            End If

            ' The group box is titled with the description of the edited table.
            Me.grbTarget.Text = objTables(Me.mTableName).Description
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataRelation:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
        Return Result
    End Function
End Class
