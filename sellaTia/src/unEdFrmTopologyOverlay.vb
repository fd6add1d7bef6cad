' Runs a polygon overlay (clip, intersection or union) between features of a chosen source table
' and every feature of a second, helper table, writing each resulting geometry into a new or
' emptied existing table. Choosing an operation rebuilds the source list, and the changes cascade:
' the source choice fills the helper list, the helper choice fills the list of existing targets,
' and each step proposes a new target table name. Apply prepares the target table, then ClipTables
' pairs features, ClipFeatures computes geometry and AddFeatureToTargetTable stores results tagged
' with both input ids. The list position 0, 1 or 2 serves throughout as the operation code, and
' the global objTables dictionary plus the target_graphic_object_type field are the shared state.
Imports System.Windows.Forms
Imports sellaTia.TypeLib

Friend Class unEdFrmTopologyOverlay
    '
    Private hlp As HelpProvider
    '
    Private target_graphic_object_type As enumGraphicObjectType
    '
    Public Sub New()
        '
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
        '
    End Sub

    ''' <summary>
    ''' Localizes the form, then fills the operation list; setting SelectedIndex to 0 raises
    ''' lstList_SelectedIndexChanged, which fills the table combos before the user sees them.
    ''' </summary>
    Private Sub unEdFrmDiagrams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        UpdateLanguageOfForm(Me, True)
        '
        With lstList.Items
            '
            .Clear()
            ' The position of each entry is the operation code read by every Select Case in this
            ' class: 0 clip, 1 intersection, 2 union, so reordering these lines changes which
            ' operation runs.
            .Add(UpdateLanguageOfItem("unEdFrmTopologyOverlay.clip"))
            .Add(UpdateLanguageOfItem("unEdFrmTopologyOverlay.intersection"))
            .Add(UpdateLanguageOfItem("unEdFrmTopologyOverlay.union"))
            '
        End With
        '
        lstList.SelectedIndex = 0
        '
    End Sub

    ''' <summary>
    ''' Runs the chosen operation with a progress helper, then refreshes the main window's data list
    ''' so the created or refilled table appears.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        '
        Try
            '
            Dim ls As New unEdServis
            '
            ls.StatusValue(lstList.Items(lstList.SelectedIndex).ToString)
            ' The same helper instance is handed to ClipTables, which advances its progress value
            ' once per source feature.
            ls.StartProgress()

            ' With no source table nothing is computed, but progress is still ended and the data
            ' list refreshed.
            If cmbSourceTable.SelectedIndex > -1 Then
                Me.Cursor = Cursors.WaitCursor
                ' Stored in a field before the loop so AddFeatureToTargetTable builds every result
                ' graphic with the source table's default geometry type.
                target_graphic_object_type = GetDefaultGraphicObjectType(objTables(cmbSourceTable.SelectedItem.ToString).DefaultStyle.FeatureType)
                ' The selected list index is passed on as the operation code.
                ClipTables(ls, lstList.SelectedIndex)
                Me.Cursor = Cursors.Default
            End If
            '
            ls.EndProgress()
            ls.ClearStatus()
            ls = Nothing
            '
            CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).RefreshListOfData()
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:cmdApply_Click", ex, "", "unEd")
            ' Resets the cursor so a failure inside ClipTables does not leave the wait cursor
            ' showing.
            Me.Cursor = Cursors.Default
            '
        End Try
        '
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        '
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        '
    End Sub

    ''' <summary>
    ''' Owner-draws each operation entry as a striped, centered label; indexes below zero are
    ''' skipped because they carry no item to draw.
    ''' </summary>
    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        '
        If e.Index >= 0 Then
            '
            Try
                '
                e.DrawBackground()
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse _
                    (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    e.DrawFocusRectangle()
                End If
                '
                Dim rect As RectangleF = e.Bounds
                ' Shrinking by one pixel keeps a thin border of the background and focus rectangle
                ' drawn above visible around the stripe.
                rect.Inflate(-1, -1)
                ' The integer remainder converts to Boolean, so odd indexes are white and even
                ' ones light gray; with three items, intersection (1) is white while clip (0) and
                ' union (2) are gray.
                If e.Index Mod 2 Then
                    e.Graphics.FillRectangle(Brushes.White, rect)
                Else
                    e.Graphics.FillRectangle(Brushes.LightGray, rect)
                End If
                '
                Dim item_text As String = lstList.Items(e.Index).ToString
                ' Text is drawn inset two pixels, centered both ways and cut with an ellipsis when
                ' it does not fit.
                If item_text.Length > 0 Then
                    '
                    Dim field_rect As RectangleF = RectangleF.FromLTRB( _
                        e.Bounds.Left + 2, _
                        e.Bounds.Top + 2, _
                        e.Bounds.Right - 2, _
                        e.Bounds.Bottom - 2)
                    '
                    Using string_format As StringFormat = New StringFormat()
                        string_format.LineAlignment = StringAlignment.Center
                        string_format.Alignment = StringAlignment.Center
                        string_format.Trimming = StringTrimming.EllipsisCharacter
                        '
                        e.Graphics.DrawString(item_text, Me.Font, _
                            Brushes.Black, field_rect, string_format)
                    End Using
                    '
                End If
                '
            Catch ex As Exception
                '
                GlobalWriteError("unEdFrmTopologyOverlay:lstList_DrawItem", ex, "", "unEd")
                '
            End Try
            '
        End If
        '
    End Sub

    ''' <summary>
    ''' The tables offered depend on the operation, so every change of operation rebuilds all
    ''' combos.
    ''' </summary>
    Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged
        '
        Try
            '
            PrepareDialogForDisplaying()
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:lstList_SelectedIndexChanged", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Offers as helper every spatial table other than the source: for clip and intersection only
    ''' region tables, for union only tables of the source's feature type; e.g. an edge source with
    ''' union lists only other edge tables.
    ''' </summary>
    Private Sub cmbSourceTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSourceTable.SelectedIndexChanged
        '
        cmbHelpTable.Items.Clear()
        '
        For Each kvpTable As System.Collections.Generic.KeyValuePair(Of String, clsFeatureTable) In objTables
            '
            If kvpTable.Value.FeatureType <> enumFeatureType.ftNonSpatial AndAlso _
                String.Equals(kvpTable.Key, cmbSourceTable.Items(cmbSourceTable.SelectedIndex).ToString) = False Then
                '
                Select Case lstList.SelectedIndex
                    Case 0 'Clipped, only polygon can be as a clipper
                        If kvpTable.Value.FeatureType = enumFeatureType.Region Then
                            cmbHelpTable.Items.Add(kvpTable.Key)
                        End If
                    Case 1 'Intersection, only polygon can be as a clipper
                        If kvpTable.Value.FeatureType = enumFeatureType.Region Then
                            cmbHelpTable.Items.Add(kvpTable.Key)
                        End If
                    Case 2 'Union, unly the same feature type theme can be as union
                        If kvpTable.Value.FeatureType = objTables(cmbSourceTable.Items(cmbSourceTable.SelectedIndex).ToString).FeatureType Then
                            cmbHelpTable.Items.Add(kvpTable.Key)
                        End If
                End Select
                '
            End If
            '
        Next
        '
        If cmbHelpTable.Items.Count > 0 Then cmbHelpTable.SelectedIndex = 0
        ' Called here as well because when no helper candidate exists, no helper selection event
        ' fires to refresh the name, which then keeps the placeholder for the helper.
        ChangeTargetTableName()
        '
    End Sub

    ''' <summary>
    ''' Lists possible existing targets: spatial tables that are neither source nor helper and share
    ''' the source's feature type, so results fit their geometry type.
    ''' </summary>
    Private Sub cmbHelpTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbHelpTable.SelectedIndexChanged
        '
        cmbExistingTable.Items.Clear()
        '
        For Each kvpTable As System.Collections.Generic.KeyValuePair(Of String, clsFeatureTable) In objTables
            '
            If kvpTable.Value.FeatureType <> enumFeatureType.ftNonSpatial AndAlso _
                String.Equals(kvpTable.Key, cmbSourceTable.Items(cmbSourceTable.SelectedIndex).ToString) = False AndAlso _
                    String.Equals(kvpTable.Key, cmbHelpTable.Items(cmbHelpTable.SelectedIndex).ToString) = False Then
                    If kvpTable.Value.FeatureType = objTables(cmbSourceTable.Items(cmbSourceTable.SelectedIndex).ToString).FeatureType Then
                        cmbExistingTable.Items.Add(kvpTable.Key)
                    End If
            End If
            '
        Next
        '
        If cmbExistingTable.Items.Count > 0 Then cmbExistingTable.SelectedIndex = 0
        ' Refreshes the proposed name so it reflects the new helper table.
        ChangeTargetTableName()
        '
    End Sub

    ''' <summary>
    ''' The two radio handlers mirror each other; the assignment re-enters the other handler only
    ''' while states differ, so the exchange stops after one round.
    ''' </summary>
    Private Sub rabNew_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rabNew.CheckedChanged
        '
        Try
            '
            rabExisting.Checked = Not rabNew.Checked
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:rabNew_CheckedChanged", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    Private Sub rabExisting_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rabExisting.CheckedChanged
        '
        Try
            '
            rabNew.Checked = Not rabExisting.Checked
            ' Existing targets can be picked only while existing mode is on.
            cmbExistingTable.Enabled = rabExisting.Checked
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:rabExisting_CheckedChanged", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Resets the dialog for the current operation: clears all combos, returns to new table mode,
    ''' sets the helper group caption and refills the source list, whose first selection starts the
    ''' cascade into the helper and existing lists.
    ''' </summary>
    Private Sub PrepareDialogForDisplaying()
        '
        Try
            '
            'Naplní se zdrojová tabulka
            cmbSourceTable.Items.Clear()
            cmbHelpTable.Items.Clear()
            cmbExistingTable.Items.Clear()
            ' Setting this raises rabNew_CheckedChanged, which unchecks the existing option.
            rabNew.Checked = True
            '
            Select Case lstList.SelectedIndex
                Case 0
                    grbHelpTable.Text = UpdateLanguageOfItem("unEdFrmTopologyOverlay.clip_table")
                Case 1
                    grbHelpTable.Text = UpdateLanguageOfItem("unEdFrmTopologyOverlay.intersection_table")
                Case 2
                    grbHelpTable.Text = UpdateLanguageOfItem("unEdFrmTopologyOverlay.union_table")
            End Select
            '
            'Naplní se vstupní tabulka
            For Each kvpTable As System.Collections.Generic.KeyValuePair(Of String, clsFeatureTable) In objTables
                '
                If kvpTable.Value.FeatureType <> enumFeatureType.ftNonSpatial Then
                    '
                    Select Case lstList.SelectedIndex
                        Case 0 'Clipped, aspoň jeden prvek linie, polygon
                            ' Point tables are never offered as sources for clip or intersection;
                            ' union accepts any spatial table.
                            If kvpTable.Value.FeatureType = enumFeatureType.Point Then Continue For 'U bodu nedává tento prvek smysl
                            cmbSourceTable.Items.Add(kvpTable.Key)
                            '
                        Case 1 'Intersection,
                            If kvpTable.Value.FeatureType = enumFeatureType.Point Then Continue For 'U bodu nedává tento prvek smysl
                            cmbSourceTable.Items.Add(kvpTable.Key)
                            '
                        Case 2 'Union, unly the same feature type theme can be as union
                            cmbSourceTable.Items.Add(kvpTable.Key)
                            '
                    End Select

                End If
                '
            Next
            '
            If cmbSourceTable.Items.Count > 0 Then cmbSourceTable.SelectedIndex = 0
            ' Disabled explicitly after the reset, so the combo starts inactive whatever the radio
            ' handlers left.
            cmbExistingTable.Enabled = False
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:PrepareDialogForDisplaying", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Proposes a target name from the localized operation label, source and helper names and the
    ''' current time; at 9:05:07 with source roads and helper zones, clip yields the clip label
    ''' followed by _roads_zones_957.
    ''' </summary>
    Private Sub ChangeTargetTableName()
        '
        Try
            '
            Dim format As String = "{0}_{1}_{2}_"
            ' Hour, minute and second are not zero-padded, and the format placeholders stay in the
            ' string until String.Format fills them below.
            Dim ntheme As String = format & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString

            ' XXX stands in for a combo that has no selection, so a name can be proposed before
            ' both tables are chosen.
            Dim src_table As String = "XXX"
            If cmbSourceTable.SelectedIndex > -1 Then src_table = cmbSourceTable.SelectedItem.ToString
            Dim hlp_table As String = "XXX"
            If cmbHelpTable.SelectedIndex > -1 Then hlp_table = cmbHelpTable.SelectedItem.ToString

            Select Case lstList.SelectedIndex
                Case 0
                    txtNewTable.Text = String.Format(ntheme, UpdateLanguageOfItem("unEdFrmTopologyOverlay.clip"), src_table, hlp_table)
                Case 1
                    txtNewTable.Text = String.Format(ntheme, UpdateLanguageOfItem("unEdFrmTopologyOverlay.intersection"), src_table, hlp_table)
                Case 2
                    txtNewTable.Text = String.Format(ntheme, UpdateLanguageOfItem("unEdFrmTopologyOverlay.union"), src_table, hlp_table)
            End Select
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:ChangeTargetTableName", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Returns the name of the table to write into, or an empty string that makes ClipTables skip
    ''' all work; it also guarantees the SOURCEID and USEDID string columns and an OBJECTID primary
    ''' key.
    ''' </summary>
    Private Function CreateTargetTable() As String
        '
        Dim ntheme As String = ""
        '
        Try
            '
            'Pokud vyuzivame existujici
            '
            If rabExisting.Checked AndAlso cmbExistingTable.SelectedIndex > -1 Then
                ' In existing mode the chosen table's features are cleared, so results replace its
                ' previous content instead of adding to it.
                ntheme = cmbExistingTable.SelectedItem.ToString
                objTables(ntheme).Features.Clear()
            End If
            '
            'Vytvorim se nova
            If ntheme.Length < 1 Then
                '
                ntheme = txtNewTable.Text
                ' A name already present in objTables gets a time suffix, and the textbox shows
                ' the name actually used.
                If objTables.ContainsKey(ntheme) Then
                    ntheme = ntheme & "_" & _
                        Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString
                    txtNewTable.Text = ntheme
                End If
                '
                CreateNewTable(ntheme, "unassigned", objTables(cmbSourceTable.SelectedItem.ToString).FeatureType, "")
                '
            End If
            '
            If ntheme.Length > 0 Then
                '
                Dim dt As DataTable = objTables(ntheme).DataTable
                '
                If dt.Columns.Contains("SOURCEID") = False Then
                    'Neexistuje tak se vytvori
                    Dim nc As New DataColumn
                    ' The column is added only when missing, so reusing an existing target that
                    ' already has it does not throw on a duplicate column.
                    nc.DataType = System.Type.GetType("System.String")
                    nc.ColumnName = "SOURCEID"
                    nc.Caption = "SOURCEID"
                    dt.Columns.Add(nc)
                    ' The changed DataTable is handed back to the feature table after each added
                    ' column.
                    objTables(ntheme).SetDataTable(dt)
                End If
                '
                If dt.Columns.Contains("USEDID") = False Then
                    'Neexistuje tak se vytvori
                    Dim nc As New DataColumn
                    nc.DataType = System.Type.GetType("System.String")
                    nc.ColumnName = "USEDID"
                    nc.Caption = "USEDID"
                    dt.Columns.Add(nc)
                    objTables(ntheme).SetDataTable(dt)
                End If
                '
                Dim keys(0) As DataColumn
                ' OBJECTID is made the primary key of the target's data table.
                keys(0) = objTables(ntheme).DataTable.Columns("OBJECTID")
                objTables(ntheme).DataTable.PrimaryKey = keys
                '
            End If
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:CreateTargetTable", ex, "", "unEd")
            '
        End Try
        '
        Return ntheme
        '
    End Function

    ''' <summary>
    ''' Adds one feature per non-empty vertex list and writes the source and helper ids into the
    ''' matching row; the row is found by index, relying on FeatureAdd appending a row at the same
    ''' position as the new feature.
    ''' </summary>
    Private Sub AddFeatureToTargetTable(ByVal output_list As List(Of List(Of unEdPoint)), ByVal target_table As String, ByVal source_id As String, ByVal used_id As String)
        '
        Try
            '
            Dim fgr As clsFeature 'fgr - nova geometrie v tabulce Forground
            Dim oid As Integer
            '
            For s As Integer = 0 To output_list.Count - 1
                '
                If output_list(s) IsNot Nothing AndAlso output_list(s).Count > 0 Then
                    '
                    fgr = New clsFeature(New clsGraphicObject(target_graphic_object_type, output_list(s)))
                    ' Null or empty vertex lists are skipped, so empty clipping results never
                    ' become empty features.
                    objTables(target_table).FeatureAdd(CType(fgr, IFeature))
                    '
                    If fgr IsNot Nothing Then
                        '
                        oid = objTables(target_table).Features.Count - 1
                        Dim r As DataRow = objTables(target_table).DataTable.Rows(oid)
                        r("SOURCEID") = source_id
                        r("USEDID") = used_id
                        '
                    End If
                    '
                End If
                '
            Next
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:AddFeatureToTargetTable", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Pairs every chosen source feature with every helper feature and clips each pair, then
    ''' reports progress after each source feature.
    ''' </summary>
    Private Sub ClipTables(ByVal s As unEdServis, ByVal what_to_do As Integer)
        '
        Try
            '
            Dim status_value As Integer = 0
            Dim target_table As String = Me.CreateTargetTable
            '
            If target_table.Length > 0 Then
                '
                Dim outputs As New List(Of List(Of unEdPoint))
                ' By default all source features are processed; the bound is inclusive, hence
                ' Count - 1.
                Dim ic_src_table As Integer = objTables(cmbSourceTable.SelectedItem.ToString).Features.Count - 1
                Dim idxs_src_table As List(Of Integer) = Nothing
                If chkSelectedOnly.Checked Then
                    '
                    idxs_src_table = objTables(cmbSourceTable.SelectedItem.ToString).SelectIndexes("SELECTED=True")
                    If idxs_src_table.Count > 0 Then
                        ic_src_table = idxs_src_table.Count - 1
                    Else
                        ' An empty selection falls back to all features rather than processing
                        ' none.
                        idxs_src_table = Nothing
                    End If
                    '
                End If
                ' Minus one makes the inner loop run zero times when no helper table is selected.
                Dim ic_hlp_table As Integer = -1
                If cmbHelpTable.SelectedItem IsNot Nothing Then _
                    ic_hlp_table = objTables(cmbHelpTable.SelectedItem.ToString).Features.Count - 1
                '
                Dim iFtr_src As sellaTia.TypeLib.IFeature = Nothing
                ' Progress is 100 * (jj + 1) / (count + 1) rounded to Integer: three source
                ' features report 33, 67 and 100.
                Dim iFtr_hlp As sellaTia.TypeLib.IFeature = Nothing
                '
                For jj As Integer = 0 To ic_src_table
                    '
                    If idxs_src_table Is Nothing Then
                        iFtr_src = objTables(cmbSourceTable.SelectedItem.ToString).Features(jj)
                    Else
                        iFtr_src = objTables(cmbSourceTable.SelectedItem.ToString).Features(idxs_src_table(jj))
                    End If
                    '
                    For zz As Integer = 0 To ic_hlp_table
                        '
                        outputs.Clear()
                        ' ClipFeatures assigns outputs only when the pair yields a result, so the
                        ' clear just above keeps the previous pair's geometry from being added
                        ' again.
                        iFtr_hlp = objTables(cmbHelpTable.SelectedItem.ToString).Features(zz)
                        '
                        Call ClipFeatures( _
                            iFtr_src, _
                            iFtr_hlp, _
                            what_to_do, _
                            outputs)
                        '
                        If outputs.Count > 0 Then AddFeatureToTargetTable(outputs, target_table, iFtr_src.sellaTiaID, iFtr_hlp.sellaTiaID)
                        '
                    Next zz
                    '
                    status_value = 100 * ((jj + 1) / (ic_src_table + 1))
                    ' Progress is reported once per source feature, not per pair.
                    s.ProgressValue(status_value)
                    '
                Next jj
                '
            End If
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:ClipTables", ex, "", "unEd")
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' A quick test on bounding extents (containment either way or intersection) skips pairs that
    ''' cannot overlap before any vertex computation. Edge sources are clipped as polylines whatever
    ''' the operation code; region sources use the polygon operation chosen by what_to_do, and the
    ''' ByRef list is replaced by the result.
    ''' </summary>
    Private Sub ClipFeatures( _
        ByVal src_feature As sellaTia.TypeLib.IFeature, _
        ByVal clip_feature As sellaTia.TypeLib.IFeature, _
        ByVal what_to_do As Integer, _
        ByRef output_list As List(Of List(Of unEdPoint)))
        '
        Try
            '
            If CType(src_feature.GraphicObject.Extends, clsExtends).Contains(clip_feature.GraphicObject.Extends) OrElse _
                    CType(src_feature.GraphicObject.Extends, clsExtends).IsContainedBy(clip_feature.GraphicObject.Extends) OrElse _
                    CType(src_feature.GraphicObject.Extends, clsExtends).Intersects(clip_feature.GraphicObject.Extends) Then
                '
                If objTables(cmbSourceTable.SelectedItem.ToString).FeatureType = enumFeatureType.Edge Then
                    '
                    output_list = PerformClippingOfTwoPolylines(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes)
                    '
                ElseIf objTables(cmbSourceTable.SelectedItem.ToString).FeatureType = enumFeatureType.Region Then
                    '
                    Select Case what_to_do
                        'Clip
                        Case 0
                            ' The intersection is computed first as an overlap test; the
                            ' difference follows only if it is non-empty, so a source polygon
                            ' lying wholly outside the clip polygon produces no output instead of
                            ' an unchanged copy.
                            If PerformClippingOfTwoPolygons(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes, ClipperLib.ClipType.ctIntersection).Count > 0 Then _
                                output_list = PerformClippingOfTwoPolygons(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes, ClipperLib.ClipType.ctDifference)
                            '
                            'Intersect
                        Case 1
                            ' Intersection keeps only the area shared by the source and the helper
                            ' polygon.
                            output_list = PerformClippingOfTwoPolygons(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes, ClipperLib.ClipType.ctIntersection)
                            '
                            'Union
                        Case 2
                            'Union, vraci obe casti
                            If PerformClippingOfTwoPolygons(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes, ClipperLib.ClipType.ctIntersection).Count > 0 Then _
                                output_list = PerformClippingOfTwoPolygons(src_feature.GraphicObject.Vertexes, clip_feature.GraphicObject.Vertexes, ClipperLib.ClipType.ctUnion)
                            '
                    End Select
                    '
                End If
                '
            End If
            '
        Catch ex As Exception
            '
            GlobalWriteError("unEdFrmTopologyOverlay:ClipFeatures", ex, "", "unEd")
            '
        End Try
        '
    End Sub

End Class
