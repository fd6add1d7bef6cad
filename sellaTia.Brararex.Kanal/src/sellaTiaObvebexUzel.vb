' Edits the attributes of drainage nodes from the k_uzel table. A grid lists the nodes that pass a
' filter. Clicking a row loads that node into the fields and highlights it on the map, and Apply
' writes the fields back to the node and its grid row. The form has two modes, toggled by
' toolQuery. In query mode the same fields are used to type criteria, which toolSelect turns into
' a filter fragment in _mQuery for FillGridByTableData. Across most attribute getters and setters,
' Integer.MaxValue means "no value".
Imports sellaTia.TypeLib

''' <summary>
''' This is the editor for nodes of table k_uzel. The grid lists nodes matching the current filter,
''' and the fields above edit the node in _mSellaTiaID.
''' </summary>
Friend Class sellaTiaObvebexUzel
    Inherits System.Windows.Forms.Form

#Region "Constructors and destructors"

    ''' <summary>
    ''' Sets up the grid for code-built columns only: users cannot add, delete or reorder rows or
    ''' columns, and it starts empty until FillGridByTableData creates columns and rows.
    ''' </summary>
    Sub New()
        MyBase.New()

        InitializeComponent()

        ' AutoGenerateColumns is off, so the columns created in FillGridByTableData are the only
        ' ones, and they can be found by name.
        With DataGrid
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AutoGenerateColumns = False
            .RowHeadersWidth = 20
            .ColumnCount = 0
            .RowCount = 0
            .Font = Me.Font
        End With

    End Sub

#End Region

#Region "Class variables"

    ''' <summary>
    ''' Index of the grid row loaded into the fields, or -1 when none is loaded. SetDataUzlu updates
    ''' the cells of this row, and FillGridByTableData resets it to -1 before refilling.
    ''' </summary>
    Private _mRowIndex As Integer = -1
    ''' <summary>
    ''' Name (UNEDID) of the node loaded into the fields; empty when none is loaded.
    ''' </summary>
    Private _mSellaTiaID As String = String.Empty
    Private _mIsFillingGrid As Boolean = False
    ''' <summary>
    ''' Grid column used for scrolling and for the current cell in ShowFeature; 0 once the grid has
    ''' rows and -1 otherwise.
    ''' </summary>
    Private _mFirstVisibleColumnIndex As Integer = -1

    ' lokální proměnné pro vyvolání dotazu
    Private _mIsQuery As Boolean = False
    ''' <summary>
    ''' Extra filter fragment that FillGridByTableData appends to "ENABLED=True" with " and ".
    ''' SetQueryState clears it, so callers set it only after SetQueryState and before filling.
    ''' </summary>
    Private _mQuery As String
    ''' <summary>
    ''' Full filter used for the last grid fill. toolDataOut reuses it to select the same features
    ''' on the map; it stays empty if the table has no columns.
    ''' </summary>
    Private _mSqlDataGrid As String = String.Empty
    ''' <summary>
    ''' Set by AccelerateDialogueLoad when the grid was already filled with one node. It tells Load
    ''' to skip its own fill, and both Load and ShowFeature clear it together with _mQuery.
    ''' </summary>
    Private _mAcceleratedLoad As Boolean = False

#End Region

#Region "Methods in alphabetical order"

    ''' <summary>
    ''' Binds the combo boxes and fills the grid with every enabled node, unless an accelerated load
    ''' has already filled it with a single node.
    ''' </summary>
    Private Sub sellaTiaObvebexUzel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' sestavení DataGridView 
            Me.DataGrid.Tag = "DONOTTRANSLATE"
            ' The grid's tag is set before UpdateLanguageOfForm runs, so that call already sees
            ' the grid marked.
            sellaTiaObvebexMain.UpdateLanguageOfForm(Me)

            Me.PrepareDialogueBeforeDisplay()

            ' SetQueryState(False) clears _mQuery before the fill, so a normal open lists every
            ' enabled node.
            If _mAcceleratedLoad = False Then
                ' vyplnění DataGridView
                Me.SetQueryState(False)
                Me.FillGridByTableData()
            End If

            ' After an accelerated open, the one-node filter is dropped, so later refills such as
            ' leaving query mode are no longer limited to that node.
            If _mAcceleratedLoad = True Then
                _mQuery = String.Empty
                _mAcceleratedLoad = False
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_Load", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the split container 25 px from the form's right edge and 5 px above TableLayoutPanel1
    ''' as the form resizes.
    ''' </summary>
    Private Sub sellaTiaObvebexUzel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            ' For example, a 900 px wide form with scMain.Left = 10 gives scMain a width of 865.
            Me.scMain.Width = Me.Width - scMain.Left - 25
            Me.scMain.Height = Me.TableLayoutPanel1.Top - Me.scMain.Top - 5
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_Resize", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexUzel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' odstranit zvýraznění objektu této aplikace
        Try
            ' _mSellaTiaID is non-empty only after a node was loaded, and only then is there a
            ' highlight to remove.
            If _mSellaTiaID.Length > 0 Then
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_uzel", sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mSellaTiaID).Index, False)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_FormClosing", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields to the loaded node, then asks the service to refresh its property grid so
    ''' it shows the new values.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' Nothing happens when no node is loaded: the field starts empty and is cleared in query
        ' mode.
        If _mSellaTiaID Is Nothing Then
            Exit Sub
        End If

        If _mSellaTiaID.Length > 0 Then
            SetDataUzlu()

            ' zkusit aktualizovat hodnoty v příslušném PropertyGrid
            sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#Region "Events related to DataGrid"

    ''' <summary>
    ''' A click on a column header arrives with RowIndex -1, which GetDataUzlu ignores.
    ''' </summary>
    Private Sub DataGrid_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles DataGrid.CellMouseClick
        Me.GetDataUzlu(e.RowIndex)
    End Sub

    ''' <summary>
    ''' Ctrl+C hands the whole grid to the shared copy routine, not just the current cell.
    ''' </summary>
    Private Sub DataGrid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DataGrid.KeyUp
        ' obsluha zmáčknutí klávesy
        If e.KeyCode = Keys.C AndAlso e.Control = True Then
            sellaTiaObvebexMain.DataGridViewCopyData(Me.DataGrid)
        End If
    End Sub

#End Region

#Region "Events related to Terrain and Invert State"

    ''' <summary>
    ''' Both level boxes feed the depth box, so depth updates on every keystroke and also when
    ''' GetDataUzlu fills the boxes.
    ''' </summary>
    Private Sub txtInvert_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInvert.TextChanged
        Me.RecomputeNodeDepth()
    End Sub

    Private Sub txtTerrain_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTerrain.TextChanged
        Me.RecomputeNodeDepth()
    End Sub

#End Region

#Region "ToolStrip"

    ''' <summary>
    ''' Clicking the main part of the split button opens its drop-down, the same as clicking the
    ''' arrow.
    ''' </summary>
    Private Sub toolFce_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolFce.ButtonClick
        Me.toolFce.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Opens the relation-data editor filtered to this node's geometry rows. If the node has no
    ''' geometry yet, it first creates default geometry from its levels and size. Only sub types 201
    ''' to 299 are handled, matching the range that makes the button visible.
    ''' </summary>
    Private Sub toolGeometry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolGeometry.Click
        Try
            ' With no sub type selected, SelectedValue is Nothing and Convert.ToInt32 yields 0,
            ' which is outside the range, so the click does nothing.
            Dim int_sub_type As Integer = Convert.ToInt32(cbSubType.SelectedValue)

            ' zjistit, zda se jedná o vhodný typ objektu
            If 199 < int_sub_type AndAlso int_sub_type < 300 Then

                ' doplnit geometrii k danému sem
                If txtSellaTiaID.Text.Length > 0 Then
                    ' geometrie se nepřidává, pokud už tam je pro daný sepa nějaká definována
                    If sellaTiaObvebexMain.CommonData.IsRelationDataDefined(txtSellaTiaID.Text, Common.enumDataType.enumObjectGeometry) = False Then
                        ' Defaults used when a box is empty or does not parse: invert 0 and
                        ' terrain 2, which gives a height of 2.
                        Dim double_invert_level As Double = 0.0
                        Dim double_terrain_level As Double = 2.0
                        Dim double_hodnota As Double = 0.0

                        ' kontrola souřadnic
                        If txtInvert.Text.Length > 0 AndAlso Double.TryParse(txtInvert.Text, double_hodnota) Then
                            double_invert_level = double_hodnota
                        End If

                        If txtTerrain.Text.Length > 0 AndAlso Double.TryParse(txtTerrain.Text, double_hodnota) Then
                            double_terrain_level = double_hodnota
                        End If

                        ' Keeps terrain above invert. For example, invert "5" and terrain "3" swap
                        ' to invert 3 and terrain 5, and equal values 4 and 4 become terrain 6.
                        ' Either way the height passed on below is 2, never negative or zero.
                        If double_terrain_level < double_invert_level Then
                            double_hodnota = double_invert_level
                            double_invert_level = double_terrain_level
                            double_terrain_level = double_hodnota
                        ElseIf double_terrain_level = double_invert_level Then
                            double_terrain_level += 2.0
                        End If

                        ' zjištění výchozích geometrických rozměrů
                        Dim double_width As Double = 2.0
                        ' The node's stored width and length are used when present. Only the names
                        ' in _mSellaTiaID and txtSellaTiaID are checked here, and they normally
                        ' agree because GetDataUzlu fills one from the other.
                        Dim double_length As Double = 2.0
                        If _mSellaTiaID.Length > 0 Then
                            Dim uzel As IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mSellaTiaID)

                            If Not uzel Is Nothing Then
                                double_width = sellaTiaObvebexAttributes.GetNodeWidth(uzel)
                                ' A missing width (Integer.MaxValue) falls back to 2.0, and that
                                ' default is written back to the node so later reads agree with
                                ' the geometry created here.
                                If double_width = Integer.MaxValue Then
                                    double_width = 2.0
                                    sellaTiaObvebexAttributes.SetNodeWidth(uzel, double_width)
                                End If

                                double_length = sellaTiaObvebexAttributes.GetNodeLength(uzel)
                                ' Same fallback as for the width: a missing length becomes 2.0 and
                                ' is stored on the node.
                                If double_length = Integer.MaxValue Then
                                    double_length = 2.0
                                    sellaTiaObvebexAttributes.SetNodeLength(uzel, double_length)
                                End If
                            End If
                        End If

                        ' sestavení geometrických dat
                        Dim list_of_object_geometry As List(Of List(Of Double)) = sellaTiaObvebexMain.CommonData.CreateNewObjectGeometryData(double_terrain_level - double_invert_level, double_invert_level, double_width, double_length)

                        ' uložení geometrických dat
                        sellaTiaObvebexMain.CommonData.SetRelationData(txtSellaTiaID.Text, Common.enumDataType.enumObjectGeometry, list_of_object_geometry)

                    End If
                End If

                ' zobrazit editovací dialog
                Dim geometry_dialogue As New sellaTia.Common.sellaTiaRelationData

                ' nastavit příslušné parametry pro dialog
                geometry_dialogue.ShowSelectedByQuery(String.Format("nazev='{0}' and typ={1}", txtSellaTiaID.Text.Replace("'", "''"), CType(Common.enumDataType.enumObjectGeometry, Integer)))

                ' zobrazit editor geometrie
                geometry_dialogue.ShowDialog(Me)
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolGeometry_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Refills the grid with only the enabled features that are selected on the map, leaving query
    ''' mode first.
    ''' </summary>
    Private Sub toolDataIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolDataIn.Click
        ' zobrazit pouze vybraná (zvýrazkněná) data
        Try

            ' SetQueryState clears _mQuery, but the selected-records branch of FillGridByTableData
            ' ignores it anyway.
            Me.SetQueryState(False)
            Me.FillGridByTableData(True)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolDataIn_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks every feature that matches the grid's current filter as selected on the map, then
    ''' redraws once.
    ''' </summary>
    Private Sub toolDataOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolDataOut.Click
        ' vybrat geo. prvky zobrazené v aktuálním dialogovém okně
        Try
            ' Nothing is selected before the grid has been filled at least once.
            If _mSqlDataGrid.Length > 0 Then
                Dim list_of_features As List(Of IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures(_mSqlDataGrid)
                Dim int_features_count As Integer = list_of_features.Count

                If int_features_count > 0 Then
                    For i As Integer = 0 To int_features_count - 1
                        list_of_features(i).Selected = True
                    Next
                End If

                sellaTiaObvebexMain.sellaTiaService.Redraw()
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolDataOut_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Renames all nodes listed in the grid through the shared rename dialog. It then carries the
    ''' new names into the loaded node, the grid cells and the geometry relation data, and reloads
    ''' the current row.
    ''' </summary>
    Private Sub toolRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRename.Click
        Try
            ' Rows whose name no longer matches a feature are left out, so this list can be
            ' shorter than the grid.
            Dim list_of_features As List(Of IFeature) = Me.GetListOfDisplayedFeatures
            Dim list_of_original_sellaTiaIDs As List(Of String) = Nothing

            If Not list_of_features Is Nothing AndAlso list_of_features.Count > 0 Then
                ' The old names come back in list_of_original_sellaTiaIDs, in the same order as
                ' list_of_features. Indexes found in one list are used on the other.
                sellaTiaObvebexMain.RenameListOfFeatures(Me, list_of_features, list_of_original_sellaTiaIDs)
            Else
                Exit Sub
            End If

            ' A Nothing result means no renaming was done, for example when the dialog was
            ' cancelled, so nothing needs updating.
            If list_of_original_sellaTiaIDs Is Nothing Then
                Exit Sub
            End If

            ' projít seznam bývalých sellaTia_ID a aktualizovat jména ve Vztahových datech
            Dim index As Integer = -1

            ' The loaded node is looked up by its old name and given its new name, so Apply and
            ' highlighting keep working after the rename.
            If _mSellaTiaID.Length > 0 Then
                index = list_of_original_sellaTiaIDs.IndexOf(_mSellaTiaID)

                If index > -1 Then
                    ' aktualizace aktuálního ID
                    _mSellaTiaID = list_of_features(index).sellaTiaID
                End If
            End If

            ' Grid rows and list items are matched through the old names. This pass only runs when
            ' every grid row produced a feature; otherwise the grid keeps the old names until it
            ' is refilled.
            If Me.DataGrid.RowCount = list_of_features.Count Then
                ' jsou-zobrazeny všechny přejmenované sepy, je možné aktualizovat DataGrid
                index = 0

                For i As Integer = 0 To Me.DataGrid.RowCount - 1
                    ' For example, if row 3 shows "U7" and "U7" is at index 5 of the old names,
                    ' row 3 gets the new name of feature 5, and geometry data stored under "U7" is
                    ' renamed with it.
                    index = list_of_original_sellaTiaIDs.IndexOf(Me.DataGrid.Item("UNEDID", i).Value.ToString)

                    If index > -1 Then
                        Me.DoRenamingInConnectedObjects(list_of_original_sellaTiaIDs(index), list_of_features(index).sellaTiaID)
                        Me.DataGrid.Item("UNEDID", i).Value = list_of_features(index).sellaTiaID
                    End If
                Next i
            End If

            ' načtení atributů vybraného sepa
            If _mRowIndex > -1 Then
                Me.GetDataUzlu(_mRowIndex)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolRename_Click", ex, "")
        End Try
    End Sub

#Region "ToolStrip - Funkce"

    ''' <summary>
    ''' For every node listed in the grid, sets the Z of the first vertex to the node's invert
    ''' level. Nodes without an invert level keep their Z. Map redrawing is held off during the
    ''' loop.
    ''' </summary>
    Private Sub toolFillVertexesByInvert_Click(sender As System.Object, e As EventArgs) Handles toolFillVertexesByInvert.Click
        ' fill vertexes
        Dim list_of_features As List(Of IFeature) = Me.GetListOfDisplayedFeatures
        If Not list_of_features Is Nothing AndAlso list_of_features.Count > 0 Then
            sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = True

            Dim sellaTia_geo_object As IGraphicObject = Nothing
            Dim list_of_vertexes As List(Of unEdPoint) = Nothing
            Dim double_value As Double = 0.0
            For i As Integer = 0 To list_of_features.Count - 1
                sellaTia_geo_object = list_of_features(i).GraphicObject
                list_of_vertexes = sellaTia_geo_object.Vertexes
                double_value = sellaTiaObvebexAttributes.GetNodeInvertLevel(list_of_features(i))
                ' The vertex list is changed and then assigned back, together with ExtendsRefresh,
                ' so the changed Z is written into the graphic object and its extents are
                ' refreshed.
                If double_value <> Integer.MaxValue Then list_of_vertexes(0).Z = double_value
                sellaTia_geo_object.Vertexes = list_of_vertexes
                sellaTia_geo_object.ExtendsRefresh()
                list_of_features(i).GraphicObject = sellaTia_geo_object
            Next

            ' Turning redrawing back on lets the map show all changed nodes in one pass.
            sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = False
        End If
    End Sub

#End Region

#End Region

#Region "ToolStrip - QBE"

    ''' <summary>
    ''' Toggles query mode. Entering it empties the grid and every field so they can take search
    ''' criteria; leaving it without Select refills the grid unfiltered.
    ''' </summary>
    Private Sub toolQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolQuery.Click
        Try
            ' odstranit zvýraznění objektu této aplikace
            If _mSellaTiaID.Length > 0 Then
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_uzel", sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mSellaTiaID).Index, False)
            End If

            ' _mQuery is already empty here, because SetQueryState(True) cleared it on entering,
            ' so this refill lists every enabled node.
            If _mIsQuery = True Then
                _mIsQuery = False
                Me.FillGridByTableData()
            Else
                ' The loaded node is dropped, so Apply does nothing and closing the form has no
                ' highlight to remove until a row is clicked again.
                _mIsQuery = True
                _mSellaTiaID = String.Empty
                Me.DataGrid.DataSource = Nothing
                Me.DataGrid.RowCount = 0
                Me.txtSellaTiaID.Text = ""
                Me.txtNote.Text = ""
                Me.txtInvert.Text = ""
                Me.txtTerrain.Text = ""
                sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)
                sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)
                sellaTiaObvebexMain.ClearComboBox(Me.cbState)
            End If

            Me.SetQueryState(_mIsQuery)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolQuery_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter from the criteria typed in query mode, clears each input after reading it,
    ''' and refills the grid with the matching nodes. Filled inputs are joined with " and ".
    ''' </summary>
    Private Sub toolSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSelect.Click
        Try
            ' zjistit zadané hodnoty v GUI a provést vybrání hodnot
            _mQuery = ""
            ' A level box is taken as a criterion only if it starts with one of these operators
            ' and has something after it. ">2.5" becomes " dno>2.5", while ">" alone or "2.5" is
            ' ignored.
            Dim str_operators() As String = New String() {"=", ">", "<"}

            ' odděleně kontrola vstupních dat
            If Me.txtSellaTiaID.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' The text goes into a LIKE pattern with quotes doubled, so wildcards typed by the
                ' user work. For example, "U1%" gives " UNEDID like 'U1%'", and O'B becomes
                ' 'O''B'.
                _mQuery &= String.Format(" UNEDID like '{0}'", Me.txtSellaTiaID.Text.Replace("'", "''"))
            End If
            Me.txtSellaTiaID.Text = ""

            If Me.txtNote.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format(" poznamka like '{0}'", Me.txtNote.Text.Replace("'", "''"))
            End If
            Me.txtNote.Text = ""

            If Me.txtInvert.Text.Length > 1 AndAlso str_operators.Contains(Me.txtInvert.Text.Substring(0, 1)) Then
                ' kontrola operátoru
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' The operator and value are appended as typed, so "<3" together with a name of
                ' "U1" gives " UNEDID like 'U1' and  dno<3".
                _mQuery &= String.Format(" dno{0}", Me.txtInvert.Text)
            End If
            Me.txtInvert.Text = ""

            If Me.txtTerrain.Text.Length > 1 AndAlso str_operators.Contains(Me.txtTerrain.Text.Substring(0, 1)) Then
                ' kontrola operátoru
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("teren{0}", Me.txtTerrain.Text)
            End If
            Me.txtTerrain.Text = ""

            If Me.cbSubType.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' Code-list choices match on their bound "hodnota" value, not on the displayed
                ' name.
                _mQuery &= String.Format("SUB_TYPE={0}", Me.cbSubType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)

            If Me.cbSystem.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_system_odvodneni={0}", Me.cbSystem.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)

            If Me.cbState.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_stav={0}", Me.cbState.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbState)

            'stiskněte žádaná tlačítka a nastavte požadované dotazovací podmínky,
            'poté toto vybrání použijte pro zobrazení dat,
            'tato data zároveň budou v mapě odlišena zvýrazněnou barvou.

            ' volání funkce pro zobrazení v DataGrid
            Me.FillGridByTableData(False)

            ' SetQueryState clears _mQuery, so it must run after the fill; in the other order the
            ' filter would be lost before use.
            Me.SetQueryState(False)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolSelect_Click", ex, "")
        End Try
    End Sub

#End Region

#End Region

#Region "LongProfile - funkce pro zobrazení z ev. připojovaného formuláře pro LongProfile"

    ''' <summary>
    ''' Fills the grid with just the node named sellatia_id. It sets the flags that Load and
    ''' ShowFeature check, so the one-node filter is used once and then dropped.
    ''' </summary>
    Public Sub AccelerateDialogueLoad(ByVal sellatia_id As String)
        ' jedná se o speciální rychlé otevření dialogu
        ' řešení pouze pro případ, kdy klient chce prohlížet delší profil a speciálním způsobem
        ' pro každý sopa otevírat tento dialog

        If Me.Visible = False Then
            ' Query mode is reset only while the form is hidden. SetQueryState clears _mQuery, so
            ' it must come before the filter is set below.
            Me.SetQueryState(False)
        End If

        ' načíst pouze jeden požadovaný objekt - nejprve máme nastaven SQL text
        _mAcceleratedLoad = True
        ' Quotes in the name are doubled for the filter; for example O'B becomes 'O''B'.
        _mQuery = String.Format("UNEDID = '{0}'", If(sellatia_id Is Nothing, sellatia_id, sellatia_id.Replace("'", "''")))
        Me.FillGridByTableData()

        ' následně je nutné načíst atributy sepa a vysvítit jej 
    End Sub

    ''' <summary>
    ''' Scrolls to, selects and loads the grid row whose UNEDID equals sellatia_id; the comparison
    ''' is case-sensitive. Nothing is selected when no row or more than one row matches. Any pending
    ''' accelerated-load state is cleared either way.
    ''' </summary>
    Public Sub ShowFeature(ByVal sellatia_id As String)
        ' funkce pro zobrazení sepa ve vnitřním DataGridView
        Dim row_index As Integer = -1

        ' Every row is compared, so the count below can detect duplicate names.
        Dim list_rows = From [row] In DataGrid.Rows Where String.Equals(CType([row], DataGridViewRow).Cells("UNEDID").Value.ToString, sellatia_id) Select [row]

        If list_rows.Count() = 1 Then
            ' nalezen pouze jeden sepa
            row_index = CType(list_rows(0), DataGridViewRow).Index
            DataGrid.FirstDisplayedScrollingRowIndex = row_index
            ' The first cell is made visible and current so the keyboard focus set below lands on
            ' this row.
            DataGrid.FirstDisplayedCell = DataGrid.Item(_mFirstVisibleColumnIndex, row_index)
            DataGrid.CurrentCell = DataGrid.Item(_mFirstVisibleColumnIndex, row_index)
            Me.GetDataUzlu(row_index)
            DataGrid.Focus()
        End If

        ' pokud se jedna o rychle zobrazovanou tabulku
        If _mAcceleratedLoad = True Then
            ' Clearing the one-node filter here covers an accelerated load of a form that is
            ' already showing, where Load does not run again.
            _mQuery = String.Empty
            _mAcceleratedLoad = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads the fields from the node only when it is the one loaded here; other ids are ignored.
    ''' </summary>
    Public Sub RefreshFeatureData(ByVal sellatia_id As String)
        ' funkce pro aktualizaci dat u zobrazeného sepa
        ' pokud je toto zobrazený, pak je aktualizována zobrazená definice
        ' jinak není prováděna aktualizace
        If String.Equals(_mSellaTiaID, sellatia_id) Then
            Me.ShowFeature(sellatia_id)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Binds the sub type, system and state combo boxes to their code tables. Each shows "nazev"
    ''' and exposes "hodnota" as SelectedValue, the value that GetDataUzlu sets and SetDataUzlu
    ''' reads.
    ''' </summary>
    Private Sub PrepareDialogueBeforeDisplay()
        ' příprava načtení dat z DB
        Try

            With Me.cbSubType
                .Items.Clear()
                ' Items are cleared before DataSource is set, because a combo box cannot have both
                ' a bound source and its own items.
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_uzel_subtype").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With Me.cbSystem
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_system_odvodneni").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With Me.cbState
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_stav").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:PrepareDialogueBeforeDisplay", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid's columns and rows from the features of k_uzel that pass the current
    ''' filter, then loads the first row. boolSelectedRecords limits the grid to selected features
    ''' and ignores _mQuery.
    ''' </summary>
    Private Sub FillGridByTableData(Optional ByVal boolSelectedRecords As Boolean = False)
        ' funkce pro naplneni dat do DataGrid z tabulky k_uzel
        Try

            ' The old row index and filter are reset first, so a failed or empty fill leaves no
            ' stale row for SetDataUzlu to write to.
            _mRowIndex = -1
            _mSqlDataGrid = String.Empty

            Dim kTable As sellaTia.TypeLib.IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim grid As DataGridView = Me.DataGrid

            With grid
                .DataSource = Nothing
                .ColumnCount = 0
                .RowCount = 0

                ' The grid stays empty if the table has no columns yet.
                If kTable.DataTable.Columns.Count > 0 Then

                    Dim list_of_features As List(Of IFeature) = Nothing

                    If boolSelectedRecords = True Then
                        ' načte pouze vybrané data
                        _mSqlDataGrid = "SELECTED=True and ENABLED=True"
                    Else
                        ' Disabled features are always excluded. With a query, the result is, for
                        ' example, "ENABLED=True and  UNEDID like 'U1'".
                        _mSqlDataGrid = "ENABLED=True"

                        ' načte základní atributy kolektoru
                        If _mQuery.Length > 0 Then
                            _mSqlDataGrid &= " and " & _mQuery
                        End If
                    End If

                    _mFirstVisibleColumnIndex = -1

                    ' provedení SQL dotazu
                    list_of_features = kTable.SelectFeatures(_mSqlDataGrid)

                    ' vyplnění DataGridView daty z mapy
                    If Not list_of_features Is Nothing AndAlso list_of_features.Count > 0 Then
                        Dim double_value As Double = 0.0

                        ' sepa DataGrid naplnit v souladu se specifikovaným způsobem uložení v RowTag
                        .ColumnCount = 3
                        ' Each row i shows list_of_features(i), so rows keep the order returned by
                        ' SelectFeatures.
                        .RowCount = list_of_features.Count

                        With .Columns.Item(0)
                            .Name = "UNEDID"
                            .HeaderText = kTable.DataTable.Columns("UNEDID").Caption
                            .SortMode = DataGridViewColumnSortMode.NotSortable
                        End With

                        With .Columns.Item(1)
                            .Name = "dno"
                            .HeaderText = kTable.DataTable.Columns("dno").Caption
                            .SortMode = DataGridViewColumnSortMode.NotSortable
                        End With

                        With .Columns.Item(2)
                            .Name = "teren"
                            .HeaderText = kTable.DataTable.Columns("teren").Caption
                            .SortMode = DataGridViewColumnSortMode.NotSortable
                        End With

                        ' doplnění sloupce pro výběr SUB_TYPE uzlů s příslušnou hodnotou
                        Dim comboBox As New DataGridViewComboBoxColumn
                        With comboBox
                            .Name = "SUB_TYPE"
                            .HeaderText = kTable.DataTable.Columns("SUB_TYPE").Caption
                            .SortMode = DataGridViewColumnSortMode.NotSortable
                            .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_uzel_subtype").DataTable
                            .ValueMember = "hodnota"
                            .ValueType = sellaTiaObvebexMain.sellaTiaService.Table("c_k_uzel_subtype").DataTable.Columns("hodnota").DataType
                            .DisplayMember = "nazev"
                            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                            .FlatStyle = FlatStyle.Flat
                        End With
                        ' Inserting at 1 gives the order UNEDID, SUB_TYPE, dno, teren. Cells are
                        ' filled by column name, so this order does not affect the loop below.
                        .Columns.Insert(1, comboBox)

                        ' nastavení prvního sloupce podle sudého a lichého radku
                        _mFirstVisibleColumnIndex = 0

                        ' zjistit, zda se jedná o long hodnotu uzlu
                        Dim boolIsInt64 As Boolean = False
                        ' Cell values in a DataGridViewComboBoxColumn must have the same type as
                        ' the bound "hodnota" values. Otherwise the grid cannot match them to an
                        ' item and raises DataError, so the sub type is converted to Int64 or
                        ' Int32 to match.
                        If sellaTiaObvebexMain.sellaTiaService.Table("c_k_uzel_subtype").DataTable.Columns("hodnota").DataType Is GetType(Int64) Then
                            boolIsInt64 = True
                        End If

                        ' vlastní naplnění prvků DataGridView
                        For i As Integer = 0 To .RowCount - 1
                            .Rows(i).Cells("UNEDID").Value = list_of_features(i).DataRow("UNEDID")

                            If boolIsInt64 = True Then
                                .Rows(i).Cells("SUB_TYPE").Value = Convert.ToInt64(list_of_features(i).DataRow("SUB_TYPE"))
                            Else
                                .Rows(i).Cells("SUB_TYPE").Value = Convert.ToInt32(list_of_features(i).DataRow("SUB_TYPE"))
                            End If

                            ' dno
                            double_value = sellaTiaObvebexAttributes.GetNodeInvertLevel(list_of_features(i))
                            ' Missing levels show as empty cells; others show with three decimals,
                            ' such as 101.250.
                            If double_value <> Integer.MaxValue Then
                                .Rows(i).Cells("dno").Value = double_value.ToString("N3")
                            Else
                                .Rows(i).Cells("dno").Value = Nothing
                            End If

                            double_value = sellaTiaObvebexAttributes.GetNodeTerrainLevel(list_of_features(i))
                            If double_value <> Integer.MaxValue Then
                                .Rows(i).Cells("teren").Value = double_value.ToString("N3")
                            Else
                                .Rows(i).Cells("teren").Value = Nothing
                            End If

                        Next i

                    End If

                    ' After a fill, the first node is loaded and highlighted right away; an empty
                    ' result leaves the fields as they were.
                    If .RowCount > 0 Then
                        ' zobrazení daného sepa v mapě !!!!!
                        Me.GetDataUzlu(0)
                    End If

                End If

            End With

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:FillGridByTableData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form between editing (False) and criteria entry (True). It always clears
    ''' _mQuery, so any filter must be set after this call.
    ''' </summary>
    Private Sub SetQueryState(ByVal boolQuery As Boolean)
        _mQuery = ""
        _mIsQuery = boolQuery
        Me.toolQuery.Checked = _mIsQuery
        Me.toolSelect.Visible = _mIsQuery
        ' Coordinates cannot be used as search criteria, so they are disabled in query mode; the
        ' depth box is hidden because it is computed, not searched.
        Me.txtXCoor.Enabled = Not _mIsQuery
        Me.txtYCoor.Enabled = Not _mIsQuery
        Me.txtCDepth.Visible = Not _mIsQuery

        Me.TableLayoutPanel1.Visible = Not _mIsQuery
    End Sub

    ''' <summary>
    ''' Loads the node shown in the given grid row into the fields and highlights it on the map.
    ''' Negative indexes, such as header clicks, are ignored.
    ''' </summary>
    Private Sub GetDataUzlu(ByVal row_index As Integer)
        ' funkce pro naplnění dat o uzlu
        If row_index >= 0 Then
            Try
                ' The row is remembered even if loading fails below, so SetDataUzlu writes to this
                ' row later.
                _mRowIndex = row_index

                ' Before the first fill the grid has no columns, and nothing is loaded.
                If Me.DataGrid.Columns.Contains("UNEDID") Then
                    ' _mSellaTiaID follows the clicked row. Apply, highlighting and closing all
                    ' act on this name.
                    _mSellaTiaID = Me.DataGrid.Rows(row_index).Cells("UNEDID").Value.ToString

                    ' nalezení datové řady daného uzlu
                    Dim uzel As sellaTia.TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mSellaTiaID)

                    ' zvýraznění daného prvku v mapě
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_uzel", uzel.Index, True)
                    Dim int_value As Integer = 0

                    ' zadání hodnot atributů uzlu
                    Me.txtSellaTiaID.Text = uzel.sellaTiaID

                    int_value = uzel.SubType
                    sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)
                    ' ClearComboBox runs before each assignment, so a value missing from the code
                    ' list does not leave the previous node's choice showing.
                    Me.cbSubType.SelectedValue = int_value
                    ' zpristupnit možnost editace geometrie
                    If 199 < int_value AndAlso int_value < 300 Then
                        Me.toolGeometry.Visible = True
                    Else
                        Me.toolGeometry.Visible = False
                    End If

                    int_value = sellaTiaObvebexAttributes.GetNodeNetType(uzel)
                    sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)
                    ' A missing value (Integer.MaxValue) sets SelectedValue to -1 instead.
                    If int_value <> Integer.MaxValue Then
                        Me.cbSystem.SelectedValue = int_value
                    Else
                        Me.cbSystem.SelectedValue = -1
                    End If

                    int_value = sellaTiaObvebexAttributes.GetNodeState(uzel)
                    sellaTiaObvebexMain.ClearComboBox(Me.cbState)
                    If int_value <> Integer.MaxValue Then
                        Me.cbState.SelectedValue = int_value
                    Else
                        Me.cbState.SelectedValue = -1
                    End If

                    ' Coordinates come from the first vertex, rounded to 3 decimals. SetDataUzlu
                    ' moves the node only when the typed point differs by more than 0.1, so this
                    ' rounding alone never moves it.
                    Me.txtXCoor.Text = Math.Round(uzel.GraphicObject.Vertexes(0).X, 3).ToString
                    Me.txtYCoor.Text = Math.Round(uzel.GraphicObject.Vertexes(0).Y, 3).ToString

                    ' Missing levels leave the boxes empty, which in turn empties the depth box
                    ' through RecomputeNodeDepth.
                    Dim double_value As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(uzel)
                    If double_value <> Integer.MaxValue Then
                        Me.txtInvert.Text = Math.Round(double_value, 3).ToString
                    Else
                        Me.txtInvert.Text = ""
                    End If

                    double_value = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)
                    If double_value <> Integer.MaxValue Then
                        Me.txtTerrain.Text = Math.Round(double_value, 3).ToString
                    Else
                        Me.txtTerrain.Text = ""
                    End If

                    Me.txtNote.Text = sellaTiaObvebexAttributes.GetNodeNote(uzel)
                End If

            Catch ex As System.Exception
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:GetDataUzlu", ex, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes every field back to the loaded node, including name, code values, levels, note and
    ''' position, and mirrors the changes into the current grid row. The Finally part runs even on
    ''' the early exit below: it reselects the node in the grid and refreshes the long-profile
    ''' forms.
    ''' </summary>
    Private Sub SetDataUzlu()
        ' funkce pro uložení dat o uzlu
        Dim reload_grid As Boolean = False
        Try

            ' Nothing is loaded, for example in query mode. ShowFeature in Finally then finds no
            ' row for the empty name.
            If _mSellaTiaID.Length < 1 Then
                Exit Sub
            End If

            ' int proměnné pro zjištěné a nastavované hodnot
            Dim int_value As Integer = -1
            Dim double_value As Double = 0.0

            ' nalezení datové řady daného uzlu
            Dim uzel As sellaTia.TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(_mSellaTiaID)
            ' The old name is kept so the grid cell and relation data can be moved to the new
            ' name.
            Dim str_sellatia_id_original As String = uzel.sellaTiaID

            ' The name is written first. Later steps work with _mSellaTiaID, which now holds the
            ' new name, while uzel still refers to the same feature.
            uzel.sellaTiaID = Me.txtSellaTiaID.Text
            _mSellaTiaID = uzel.sellaTiaID
            If String.Equals(str_sellatia_id_original, _mSellaTiaID) = False Then
                Me.txtSellaTiaID.Text = _mSellaTiaID

                ' nelze načíst aktuální řádek dp DataGrid
                If Me.DataGrid.Rows.Count < 1 Then
                    ' With no rows there is no row to update, so once the fields are written the
                    ' grid is refilled with just this node under its new name.
                    reload_grid = True
                Else
                    ' The current row shows the renamed node, so only its UNEDID cell is updated
                    ' here.
                    Me.DataGrid.Rows(_mRowIndex).Cells("UNEDID").Value = _mSellaTiaID
                End If

                ' Geometry relation data stored under the old name follows the node to its new
                ' name.
                Me.DoRenamingInConnectedObjects(str_sellatia_id_original, _mSellaTiaID)
            End If

            int_value = -1
            ' The value is read from the selected DataRowView's "hodnota" column. No selection or
            ' a value that does not parse gives -1, which is then stored as the sub type.
            If Not Me.cbSubType.SelectedItem Is Nothing AndAlso Me.cbSubType.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbSubType.SelectedItem, DataRowView).Row(Me.cbSubType.ValueMember).ToString, int_value) = False Then
                    int_value = -1
                End If
            End If

            If uzel.SubType <> int_value Then
                uzel.SubType = int_value

                ' The new value is stored with the same type as the existing cell value, which was
                ' set as Int32 or Int64 during the fill to match the combo column.
                If _mRowIndex > -1 AndAlso Me.DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value.GetType Is GetType(Integer) Then
                    Me.DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value = int_value
                ElseIf _mRowIndex > -1 AndAlso Me.DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value.GetType Is GetType(Int64) Then
                    Me.DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value = CType(int_value, Int64)
                End If
            End If

            ' Only sub types 201 to 299 show the geometry tool. For those, a renamed node's
            ' geometry row in c_data is also given the new name.
            If 199 < int_value AndAlso int_value < 300 Then
                Me.toolGeometry.Visible = True
                ' aktualizace dat ve vztahových datech (pokud se změní sellatia_id)
                If String.Equals(str_sellatia_id_original, _mSellaTiaID) = False Then
                    ' Only the first matching row is renamed. Quotes in the old name are doubled
                    ' so the filter stays valid.
                    Dim vztahova_data() As DataRow = sellaTiaObvebexMain.sellaTiaService.Table("c_data").DataTable.Select(String.Format("nazev='{0}' and typ={1}", If(str_sellatia_id_original Is Nothing, str_sellatia_id_original, str_sellatia_id_original.Replace("'", "''")), CInt(Common.enumDataType.enumObjectGeometry)))
                    If vztahova_data.Length > 0 Then
                        vztahova_data(0).Item("nazev") = _mSellaTiaID
                    End If
                End If
            Else
                Me.toolGeometry.Visible = False
            End If

            int_value = -1
            If Not Me.cbSystem.SelectedItem Is Nothing AndAlso Me.cbSystem.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbSystem.SelectedItem, DataRowView).Row(Me.cbSystem.ValueMember).ToString, int_value) = False Then
                    int_value = -1
                End If
            End If
            ' A system or state of -1 is passed straight to the attribute setter when the combo
            ' box has no usable selection.
            sellaTiaObvebexAttributes.SetNodeNetType(uzel, int_value)

            int_value = -1
            If Not Me.cbState.SelectedItem Is Nothing AndAlso Me.cbState.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbState.SelectedItem, DataRowView).Row(Me.cbState.ValueMember).ToString, int_value) = False Then
                    int_value = -1
                End If
            End If
            sellaTiaObvebexAttributes.SetNodeState(uzel, int_value)

            'XY nelze měnit-------------------------------------------------------------------------------
            If Me.txtInvert.Text.Length > 0 AndAlso Double.TryParse(Me.txtInvert.Text, double_value) Then
                ' A valid level is stored and shown with three decimals in the grid; an empty or
                ' unparsable box stores Integer.MaxValue, meaning no value, and empties the cell.
                sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, double_value)
                If _mRowIndex > -1 Then Me.DataGrid.Rows(_mRowIndex).Cells("dno").Value = double_value.ToString("N3")
            Else
                sellaTiaObvebexAttributes.SetNodeInvertLevel(uzel, Integer.MaxValue)
                If _mRowIndex > -1 Then Me.DataGrid.Rows(_mRowIndex).Cells("dno").Value = Nothing
            End If

            If Me.txtTerrain.Text.Length > 0 AndAlso Double.TryParse(Me.txtTerrain.Text, double_value) Then
                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, double_value)
                If _mRowIndex > -1 Then Me.DataGrid.Rows(_mRowIndex).Cells("teren").Value = double_value.ToString("N3")
            Else
                sellaTiaObvebexAttributes.SetNodeTerrainLevel(uzel, Integer.MaxValue)
                If _mRowIndex > -1 Then Me.DataGrid.Rows(_mRowIndex).Cells("teren").Value = Nothing
            End If

            ' The note is stored as typed, including an empty string.
            sellaTiaObvebexAttributes.SetNodeNote(uzel, Me.txtNote.Text)

            ' úprava souřadnic - případně posun vrcholů uzlu
            Dim list_of_vertexes As List(Of unEdPoint) = uzel.GraphicObject.Vertexes
            ' A copy of the first vertex is made. Only X and Y that parse are replaced; Z and any
            ' coordinate that fails to parse keep their current values.
            Dim sellaTia_point As New unEdPoint(list_of_vertexes(0).X, list_of_vertexes(0).Y, list_of_vertexes(0).Z)
            If Double.TryParse(Me.txtXCoor.Text, double_value) Then sellaTia_point.X = double_value
            If Double.TryParse(Me.txtYCoor.Text, double_value) Then sellaTia_point.Y = double_value

            ' pokud došlo alespoň k 10 cm posunu
            If sellaTiaObvebexMath.PointToPointDistance(list_of_vertexes(0), sellaTia_point, False) > 0.1 Then
                ' The node moves only when the typed point lies more than 0.1 from the current
                ' one. For example, changing X by 0.05 is ignored.
                list_of_vertexes(0) = sellaTia_point
                Dim sellaTia_geo_object As IGraphicObject = uzel.GraphicObject
                sellaTia_geo_object.Vertexes = list_of_vertexes
                sellaTia_geo_object.ExtendsRefresh()
                uzel.GraphicObject = sellaTia_geo_object
            End If

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:SetDataUzlu", ex, "")
        Finally
            ' When the grid had no rows, it is refilled with just this node under its current
            ' name. ShowFeature then selects that row and clears the accelerated state.
            If reload_grid = True Then Me.AccelerateDialogueLoad(_mSellaTiaID)
            ' Reloading through ShowFeature refreshes the fields and the highlight from the stored
            ' values.
            Me.ShowFeature(_mSellaTiaID)
            sellaTiaObvebexMain.RefreshAllLongProfForms()
        End Try
    End Sub

    ''' <summary>
    ''' Moves the node's geometry relation data from old_name to new_name. It does nothing if no
    ''' geometry exists under the old name.
    ''' </summary>
    Private Sub DoRenamingInConnectedObjects(ByVal old_name As String, ByVal new_name As String)
        ' funkce pro provedení přejmenování objektů v souladu s výsledkem dialogu pro přejmenování
        Try
            If sellaTiaObvebexMain.CommonData.IsRelationDataDefined(old_name, Common.enumDataType.enumObjectGeometry) = True Then
                sellaTiaObvebexMain.CommonData.RenameRelationData(old_name, new_name, Common.enumDataType.enumObjectGeometry)
            End If

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:DoRenamingInConnectedObjects", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Fills the depth box with terrain minus invert, rounded to 3 decimals, or empties it when
    ''' either box does not parse. For example, invert 101.25 and terrain 103.5 give 2.25.
    ''' </summary>
    Private Sub RecomputeNodeDepth()
        Try
            Dim double_dno As Double = 0.0
            Dim double_teren As Double = 0.0

            If Double.TryParse(Me.txtInvert.Text, double_dno) AndAlso Double.TryParse(Me.txtTerrain.Text, double_teren) Then
                Me.txtCDepth.Text = Math.Round(double_teren - double_dno, 3).ToString
            Else
                Me.txtCDepth.Text = ""
            End If

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:RecomputeNodeDepth", ex, "")
            Me.txtCDepth.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the k_uzel feature for each grid row's UNEDID, in row order, and skips names that
    ''' no longer match a feature.
    ''' </summary>
    Private Function GetListOfDisplayedFeatures() As List(Of IFeature)
        Dim list_of_features As List(Of IFeature) = Nothing

        ' Without rows or without the UNEDID column, the result is Nothing, not an empty list.
        If Me.DataGrid.RowCount > 0 AndAlso Me.DataGrid.ColumnCount > 0 AndAlso Me.DataGrid.Columns.Contains("UNEDID") Then
            Dim str_sellaTiaID As String = String.Empty
            Dim sellaTia_feature As IFeature = Nothing

            For i As Integer = 0 To Me.DataGrid.RowCount - 1
                str_sellaTiaID = Me.DataGrid.Rows(i).Cells("UNEDID").Value.ToString
                sellaTia_feature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(str_sellaTiaID)
                ' The list is created only when a first feature is found, so callers must check
                ' for Nothing as well as for a count of zero.
                If Not sellaTia_feature Is Nothing Then
                    If list_of_features Is Nothing Then
                        list_of_features = New List(Of IFeature)
                    End If
                    list_of_features.Add(sellaTia_feature)
                End If
            Next i
        End If

        ' The count can be lower than the grid's row count; toolRename compares the two before it
        ' updates grid cells.
        Return list_of_features
    End Function

End Class
