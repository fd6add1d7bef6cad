' Edits the overflow features of table "k_preliv" in a master/detail form. FillGridByTableData
' lists the features that match a filter in the grid, with their UNEDID and three lookup columns.
' Clicking a row runs GetDataObjektOK, which highlights the feature on the map and copies its
' attributes into the side fields; Apply writes the fields back through SetDataObjektOK. Query
' mode reuses the same fields as filter inputs: toolSelect turns them into _mQuery, which
' FillGridByTableData appends to "ENABLED=True". A caller can preload a single feature with
' AccelerateDialogueLoad before the form is shown; Load then skips its own fill, and Load or
' ShowFeature clears that one-ID filter afterwards.
Imports sellaTia.Common
Imports sellaTia.TypeLib
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports HydraVyp.Profile

''' <summary>
''' Form state is kept in the private fields below and shared by every handler: the loaded feature
''' ID, its grid row, the filter being built and the last filter used for the grid.
''' </summary>
Friend Class sellaTiaObvebexObjektOK

    ''' <summary>
    ''' Grid row whose feature is shown in the side fields, or -1 when none. FillGridByTableData
    ''' resets it and GetDataObjektOK sets it; SetDataObjektOK only updates grid cells when it is 0
    ''' or more.
    ''' </summary>
    Private _mRowIndex As Integer = -1         'Aktualni radek zobrazeni objektu v gridu
    ''' <summary>
    ''' An empty value means no feature is loaded, so Apply does nothing. While it is not empty,
    ''' that feature is the one highlighted on the map, and closing the form or entering query mode
    ''' removes the highlight.
    ''' </summary>
    Private _mSellaTiaID As String = String.Empty   'Aktualni UNEDID zobrazeneho objektu
    Private _mIsFillingGrid As Boolean = False     'Dialog naplnuje grid daty
    ''' <summary>
    ''' Set to 0 once the grid has columns and -1 otherwise; ShowFeature uses it as the column of
    ''' the cell it makes current.
    ''' </summary>
    Private _mFirstVisibleColumnIndex As Integer = -1  'Pocatek vyplneni gridu daty
    ''' <summary>
    ''' True while the side fields act as filter inputs rather than feature attributes.
    ''' </summary>
    Private _mIsQuery As Boolean = False        'Vzsahuje dotaz do DB
    ''' <summary>
    ''' Filter fragment with no leading "and", joined with " and " between conditions. SetQueryState
    ''' empties it, so any filter must be set after SetQueryState runs, or be used before it.
    ''' </summary>
    Private _mQuery As String                   'Vraci sql text pro praci s DB
    ''' <summary>
    ''' Full filter from the last grid fill, for example "ENABLED=True and UNEDID like 'A%'".
    ''' toolDataOut reuses it to select the same features on the map.
    ''' </summary>
    Private _mSqlDataGrid As String = String.Empty    'SQL
    ''' <summary>
    ''' True between AccelerateDialogueLoad and the first Load or ShowFeature that follows, which
    ''' tells Load not to refill the grid.
    ''' </summary>
    Private _mAcceleratedLoad As Boolean = False   'Zkraceny nacitani dialogu

    ''' <summary>
    ''' Sets the grid up for filling by hand: FillGridByTableData creates every column in code and
    ''' writes the cell values row by row, so the grid does no binding or column generation of its
    ''' own.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With DataGrid
            .AllowUserToAddRows = False            'Pridavat nove zaznamy
            .AllowUserToDeleteRows = False         'Mazat radky
            .AllowUserToOrderColumns = False       'Presouvat sloupec
            .AutoGenerateColumns = False           'Generovat sloupce
            .RowHeadersWidth = 20                  'Sirka hlavicky radku
            ' Both counts start at zero so the first fill always begins from an empty grid.
            .ColumnCount = 0
            .RowCount = 0
            .Font = Me.Font
        End With

    End Sub

    Private Sub sellaTiaObvebexObjektOK_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Konverze jazyku
            DataGrid.Tag = "DONOTTRANSLATE"
            UpdateLanguageOfForm(Me)
            'Priprava dialogu pro prvni zobrazeni
            PrepareDialogueBeforeDisplay()

            ' Normal opening: leave query mode, which also clears _mQuery, and list every enabled
            ' feature.
            If _mAcceleratedLoad = False Then
                SetQueryState(False)
                FillGridByTableData()
            End If

            ' After a preload the grid already holds the single requested feature. Clearing the
            ' one-ID filter here means later refills, such as leaving query mode, list all enabled
            ' features again.
            If _mAcceleratedLoad = True Then
                _mQuery = String.Empty
                _mAcceleratedLoad = False
            End If

        Catch ex As Exception
            ' Exceptions in any handler are logged under "class:method" and not rethrown, so the
            ' form stays open after an error.
            GlobalWriteError("sellaTiaObvebexObjektOK:sellaTiaObvebexObjektOK_Load", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexObjektOK_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Keeps a 25 px right margin and ends the split container 5 px above the button panel,
            ' so the container follows the form size.
            scMain.Width = Me.Width - scMain.Left - 25
            scMain.Height = TableLayoutPanel1.Top - scMain.Top - 5
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:sellaTiaObvebexObjektOK_Resize", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexObjektOK_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Removes the map highlight that GetDataObjektOK put on the loaded feature.
            If _mSellaTiaID.Length > 0 Then
                sellaTiaService.HighlightFeature("k_preliv", sellaTiaService.Table("k_preliv").Feature(_mSellaTiaID).Index, False)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:sellaTiaObvebexObjektOK_FormClosing", ex, "")
        End Try
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' The feature is written first; the property grid is refreshed only afterwards, so it
        ' shows the saved values.
        If (_mSellaTiaID IsNot Nothing) AndAlso (_mSellaTiaID.Length > 0) Then
            SetDataObjektOK()
            sellaTiaService.UpdatePropertyGrid()
        End If
    End Sub

#Region "Manage form controls"

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DataGrid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid.CellMouseClick
        ' Clicks on column headers arrive with RowIndex -1, and GetDataObjektOK ignores negative
        ' indexes.
        GetDataObjektOK(e.RowIndex)
    End Sub

    Private Sub DataGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid.KeyUp
        'Kopirovani
        If e.KeyCode = Keys.C AndAlso e.Control Then
            ' Ctrl+C copies the grid contents through the shared DataGridViewCopyData helper.
            DataGridViewCopyData(DataGrid)
        End If
    End Sub

    Private Sub cbCalcType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCalcType.SelectedIndexChanged
        Try
            ' Binding the combo with DataSource raises this event before ValueMember is set. At
            ' that point SelectedValue is still a row object, so CInt would fail; the length check
            ' skips that call.
            If (cbCalcType.SelectedItem IsNot Nothing) AndAlso (cbCalcType.ValueMember.Length > 0) Then
                ' Each known calculation type only changes the caption of the value field, and
                ' only type 4 shows the Q-H curve picker. For any other value the first item is
                ' selected instead, which raises this event again with that item's value.
                Select Case CInt(cbCalcType.SelectedValue)
                    Case -1
                        lblCalcValue.Text = UpdateLanguageOfTextItem("calculation_value")
                        btn_QH.Visible = False
                    Case 1
                        lblCalcValue.Text = UpdateLanguageOfTextItem("dilution_coefficient")
                        btn_QH.Visible = False
                    Case 2
                        lblCalcValue.Text = UpdateLanguageOfTextItem("rainfall_intensity")
                        btn_QH.Visible = False
                    Case 3
                        lblCalcValue.Text = UpdateLanguageOfTextItem("flow_value")
                        btn_QH.Visible = False
                    Case 4
                        lblCalcValue.Text = UpdateLanguageOfTextItem("calculation_value")
                        btn_QH.Visible = True
                    Case 5
                        lblCalcValue.Text = UpdateLanguageOfTextItem("overflow_coefficient")
                        btn_QH.Visible = False
                    Case Else
                        cbCalcType.SelectedIndex = 0
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:cbCalcType_SelectedIndexChanged", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a list of all "k_uzel" nodes, with the current upstream node preselected, and lets the
    ''' user pick one.
    ''' </summary>
    Private Sub btnFromNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFromNode.Click
        Try
            Dim myForm As New sellaTia.Common.sellaTiaList
            myForm.Text = UpdateLanguageOfTextItem("list_of_manholes")
            myForm.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)

            'Zobrazit vsechny uzly
            If (txtFromNode.Text.Length > 0) Then
                myForm.SetSelectedBySellaTiaId(txtFromNode.Text)
            End If

            myForm.ShowDialog(Me)

            'Kontrola navrtaty dialogu
            'RefreshFeatureData bude prohledavat grid
            If (myForm.DialogResult = Windows.Forms.DialogResult.OK) AndAlso (myForm.SelectedSellatiaID.Length > 0) Then
                ' Text and Tag are both set here. SetDataObjektOK writes a connection only when
                ' both are present, so typing a node ID by hand is not enough to connect it.
                txtFromNode.Text = myForm.SelectedSellatiaID
                txtFromNode.Tag = myForm.SelectedSellatiaID
            End If

            ' A new list form is created on each click and disposed here once its result has been
            ' read.
            myForm.Close()
            myForm.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:btnFromNode_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as btnFromNode_Click, for the downstream node and txtToNode.
    ''' </summary>
    Private Sub btnToNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToNode.Click
        Try
            Dim myForm As New sellaTia.Common.sellaTiaList
            myForm.Text = UpdateLanguageOfTextItem("list_of_manholes")
            myForm.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)

            'Zobrazit vsechny uzly
            If (txtToNode.Text.Length > 0) Then
                myForm.SetSelectedBySellaTiaId(txtToNode.Text)
            End If

            myForm.ShowDialog(Me)

            'Kontrola navrtaty dialogu
            'RefreshFeatureData bude prohledavat grid
            If (myForm.DialogResult = Windows.Forms.DialogResult.OK) AndAlso (myForm.SelectedSellatiaID.Length > 0) Then
                txtToNode.Text = myForm.SelectedSellatiaID
                txtToNode.Tag = myForm.SelectedSellatiaID
            End If

            myForm.Close()
            myForm.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:btnToNode_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists only the "c_data" records with typ=3, the same type that toolQH_Click uses when it
    ''' opens a curve. The picked ID goes into txt_QH only; it is stored on the feature when Apply
    ''' runs.
    ''' </summary>
    Private Sub btn_QH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_QH.Click
        Try
            Dim myForm As New sellaTia.Common.sellaTiaList
            myForm.Text = UpdateLanguageOfTextItem("list_of_QH_curves")
            myForm.ListAllFeatures("c_data", "nazev", String.Format("typ={0}", 3), Nothing)

            If txt_QH.Text.Length > 0 Then
                myForm.SetSelectedByListedText(txt_QH.Text)
            End If

            myForm.ShowDialog(Me)
            If (myForm.DialogResult = DialogResult.OK) AndAlso (myForm.SelectedIndex > -1) Then
                txt_QH.Text = myForm.SelectedSellatiaID
            End If

            myForm.Close()
            myForm.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:btn_QH_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The picked name is read from the "c_stoka" DataTable at the list's SelectedIndex. This
    ''' relies on the list showing the table's rows in their table order.
    ''' </summary>
    Private Sub btnSewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSewer.Click
        Try
            Dim myForm As New sellaTia.Common.sellaTiaList
            myForm.Text = UpdateLanguageOfTextItem("list_of_sewer_pipelines")
            myForm.ListAllFeatures("c_stoka", "nazev", Nothing, Nothing)

            If txtSewer.Text.Length > 0 Then
                myForm.SetSelectedByListedText(txtSewer.Text)
            End If

            myForm.ShowDialog(Me)
            If (myForm.DialogResult = DialogResult.OK) AndAlso (myForm.SelectedIndex > -1) Then
                txtSewer.Text = sellaTiaService.Table("c_stoka").DataTable.Rows(myForm.SelectedIndex)("nazev").ToString()
            End If

            myForm.Close()
            myForm.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:btnSewer_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads from "c_profil_nazev" by index, as btnSewer_Click does, and also copies the profile's
    ''' width and height into their fields.
    ''' </summary>
    Private Sub btnProfileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProfileName.Click
        Try
            Dim myForm As New sellaTia.Common.sellaTiaList
            myForm.Text = UpdateLanguageOfTextItem("list_of_user_profiles")
            myForm.ListAllFeatures("c_profil_nazev", "nazev", Nothing, Nothing)

            If txtProfileName.Text.Length > 0 Then
                myForm.SetSelectedByListedText(txtProfileName.Text)
            End If

            myForm.ShowDialog(Me)
            If (myForm.DialogResult = DialogResult.OK) AndAlso (myForm.SelectedIndex > -1) Then
                txtProfileName.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(myForm.SelectedIndex)("nazev").ToString()
                'Profil z listu vraci i rozmery
                txtWidth.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(myForm.SelectedIndex)("sirka").ToString()
                txtHeight.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(myForm.SelectedIndex)("vyska").ToString()
            End If

            myForm.Close()
            myForm.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnProfileName_Click", ex, "")
        End Try
    End Sub

#End Region

#Region "Manage button Fce"

    Private Sub toolFce_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolFce.ButtonClick
        ' Clicking the main part of the split button opens the same drop-down as its arrow.
        toolFce.ShowDropDown()
    End Sub

    Private Sub toolQH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolQH.Click
        ' Curve editing applies only to calculation type 4; for any other type the click does
        ' nothing.
        If CInt(cbCalcType.SelectedValue) = 4 Then
            'Vypocet pres Q-H krivku
            Dim curve_name As String = txt_QH.Text
            If curve_name.Length < 1 Then
                'Generovat nazev QH krivky
                curve_name = String.Format("{0}_weir_{1}", txtSellaTiaID.Text, CommonData.GetNextObjectIdOfDataTable())
                If curve_name.Length > 40 Then
                    curve_name = curve_name.Substring(0, 40)
                End If
            End If

            ' When no HQ relation of that name exists, a new one is built by CreateNewRelationData
            ' from the crest level (0 when the crest text does not parse) and stored under the
            ' name. txt_QH shows the new name, but the feature only keeps it after Apply.
            If CommonData.IsRelationDataDefined(curve_name, enumDataType.HQ) = False Then
                'Vytvorit QH krivku s nazvem a zadat spojeni
                Dim _OverflowLevel As Double = 0
                If Double.TryParse(txtCrestLevel.Text, _OverflowLevel) = False Then _OverflowLevel = 0.0
                Dim rel_data As List(Of List(Of Double)) = CommonData.CreateNewRelationData(enumDataType.HQ, 10, _OverflowLevel, 0)
                CommonData.SetRelationData(curve_name, enumDataType.HQ, rel_data)
                txt_QH.Text = curve_name
            End If

            Dim myForm As New sellaTia.Common.sellaTiaRelationData
            ' Single quotes are doubled for the filter text. typ=3 matches the filter used in
            ' btn_QH_Click.
            myForm.ShowSelectedByQuery(String.Format("nazev='{0}' and typ={1}", curve_name.Replace("'", "''"), 3))
            myForm.ShowDialog(Me)
            myForm.Dispose()
        End If
    End Sub

    Private Sub toolDataIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolDataIn.Click
        Try
            ' Leaves query mode and lists only the enabled features that are currently selected on
            ' the map.
            SetQueryState(False)
            FillGridByTableData(True)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:toolDataIn_Click", ex, "")
        End Try
    End Sub

    Private Sub toolDataOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolDataOut.Click
        Try
            ' Selects on the map every feature that matches the last grid filter, then redraws.
            ' This does nothing until the grid has been filled at least once.
            If _mSqlDataGrid.Length > 0 Then
                'Vybrat vsechny data
                Dim list As List(Of IFeature) = sellaTiaService.Table("k_preliv").SelectFeatures(_mSqlDataGrid)
                If list.Count > 0 Then
                    For i As Integer = 0 To list.Count - 1
                        list(i).Selected = True
                    Next
                End If
                sellaTiaService.Redraw()
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:toolDataOut_Click", ex, "")
        End Try
    End Sub

    Private Sub toolRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRename.Click
        Try
            ' Renames the features listed in the grid. RenameListOfFeatures returns Nothing when
            ' no name was changed.
            Dim list As List(Of IFeature) = GetListOfDisplayedFeatures()
            If (list IsNot Nothing) AndAlso (list.Count > 0) Then
                Dim listOfOldAndNewNames As List(Of String) = Nothing
                'Prejmenovat
                RenameListOfFeatures(Me, list, listOfOldAndNewNames)
                ' The returned list is used by position: entry i is looked up by an old ID, and
                ' list(i) then supplies the new ID. So it holds the old IDs in the same order as
                ' list, whose features already carry the new IDs.
                If (listOfOldAndNewNames IsNot Nothing) Then  'Jsou nazvy zmeneny
                    'Prejmenovat data
                    If _mSellaTiaID.Length > 0 Then
                        ' If the loaded feature was renamed, _mSellaTiaID follows it, so closing
                        ' the form or entering query mode still finds the feature.
                        Dim i As Integer = listOfOldAndNewNames.IndexOf(_mSellaTiaID)
                        If i > -1 Then
                            _mSellaTiaID = list(i).sellaTiaID
                        End If
                    End If

                    'Prejmenovat data v gridu
                    If DataGrid.RowCount = list.Count Then
                        Dim row_index As Integer = 0
                        For r As Integer = 0 To DataGrid.RowCount - 1
                            row_index = listOfOldAndNewNames.IndexOf(DataGrid("UNEDID", r).Value.ToString())
                            If (row_index > -1) Then
                                DoRenamingInConnectedObjects(listOfOldAndNewNames(row_index), list(row_index).sellaTiaID)
                                DataGrid("UNEDID", r).Value = list(row_index).sellaTiaID
                            End If
                        Next
                    End If

                    'Obnovit grid
                    If _mRowIndex > -1 Then
                        ' Reloads the side fields from the current row, so txtSellaTiaID shows the
                        ' new ID.
                        GetDataObjektOK(_mRowIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:toolRename_Click", ex, "")
        End Try
    End Sub

#End Region

#Region "Manage button Query"

    Private Sub toolQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolQuery.Click
        Try
            If _mSellaTiaID.Length > 0 Then
                ' The highlight is removed before the mode changes, because the query branch
                ' clears _mSellaTiaID.
                sellaTiaService.HighlightFeature("k_preliv", sellaTiaService.Table("k_preliv").Feature(_mSellaTiaID).Index, False)
            End If

            If _mIsQuery = True Then
                _mIsQuery = False
                ' Leaving query mode without Select. _mQuery was emptied when query mode started,
                ' so every enabled feature is listed.
                FillGridByTableData()
            Else
                _mIsQuery = True
                ' Clearing the ID makes Apply a no-op while in query mode. All the fields are
                ' blanked so they can take filter criteria.
                _mSellaTiaID = String.Empty
                DataGrid.DataSource = Nothing
                DataGrid.RowCount = 0
                txtFromNode.Text = ""
                txtFromNode.Tag = Nothing
                txtToNode.Text = ""
                txtToNode.Tag = Nothing
                txtSellaTiaID.Text = ""
                txtCalcValue.Text = ""
                txt_QH.Text = ""
                txtProfileName.Text = ""
                txtWidth.Text = ""
                txtHeight.Text = ""
                txtCrestLevel.Text = ""
                txtSewer.Text = ""
                txtNote.Text = ""
                sellaTiaObvebexMain.ClearComboBox(cbSubType)
                sellaTiaObvebexMain.ClearComboBox(cbSystem)
                sellaTiaObvebexMain.ClearComboBox(cbState)
                sellaTiaObvebexMain.ClearComboBox(cbCalcType)
                sellaTiaObvebexMain.ClearComboBox(cbOverflowShape)
            End If
            ' Runs after the branch. When leaving query mode it empties _mQuery again, but the
            ' grid has already been filled.
            SetQueryState(_mIsQuery)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:toolQuery_Click", ex, "")
        End Try
    End Sub

    Private Sub toolSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSelect.Click
        Try
            ' Builds one filter from every field the user filled in. Each field is cleared after
            ' it is read, so the next query starts from blank fields.
            _mQuery = ""
            ' Numeric fields must start with one of these characters, and only the first character
            ' is checked. For example, ">=2" in txtWidth gives "sirka>=2", while "2" alone is
            ' ignored.
            Dim list As String() = New String() {"=", ">", "<"}   'Porovnavaci znaky zadani vyberu
            If txtSellaTiaID.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' Text fields use LIKE with single quotes doubled, so the user can type wildcards.
                ' For example, ID "OK%" and width ">1" give "UNEDID like 'OK%' and sirka>1".
                _mQuery &= String.Format("UNEDID like '{0}'", txtSellaTiaID.Text.Replace("'", "''"))
            End If
            txtSellaTiaID.Text = ""     'Inicializovat pole

            If txtFromNode.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("FROM_FEATURE='k_uzel' and FROM_FEATURE_ID like '{0}'", txtFromNode.Text.Replace("'", "''"))
            End If
            txtFromNode.Text = ""  'Inicializovat pole

            If txtToNode.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("TO_FEATURE='k_uzel' and TO_FEATURE_ID like '{0}'", txtToNode.Text.Replace("'", "''"))
            End If
            txtToNode.Text = ""     'Inicializovat pole

            ' Needs more than one character, so a lone "<" adds nothing. The rest of the text
            ' after the column name is appended exactly as typed.
            If txtCalcValue.Text.Length > 1 AndAlso list.Contains(txtCalcValue.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("vypocet_hodnota{0}", txtCalcValue.Text)
            End If
            txtCalcValue.Text = ""      'Inicializovat pole

            If txtProfileName.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_profil_nazev like '{0}'", txtProfileName.Text.Replace("'", "''"))
            End If
            txtProfileName.Text = ""      'Inicializovat pole

            If txtWidth.Text.Length > 1 AndAlso list.Contains(txtWidth.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("sirka{0}", txtWidth.Text)
            End If
            txtWidth.Text = ""      'Inicializovat pole

            If txtHeight.Text.Length > 1 AndAlso list.Contains(txtHeight.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("vyska{0}", txtHeight.Text)
            End If
            txtHeight.Text = ""      'Inicializovat pole

            If txtCrestLevel.Text.Length > 1 AndAlso list.Contains(txtCrestLevel.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("uroven_hrany{0}", txtCrestLevel.Text)
            End If
            txtCrestLevel.Text = ""      'Inicializovat pole

            If txt_QH.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_qh_nazev like '{0}'", txt_QH.Text.Replace("'", "''"))
            End If
            txt_QH.Text = ""      'Inicializovat pole

            If txtSewer.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_stoka like '{0}'", txtSewer.Text.Replace("'", "''"))
            End If
            txtSewer.Text = ""      'Inicializovat pole

            If txtNote.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("poznamka like '{0}'", txtNote.Text.Replace("'", "''"))
            End If
            txtNote.Text = ""      'Inicializovat pole

            ' Combo criteria compare the lookup value directly, for example "SUB_TYPE=3".
            If cbSubType.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("SUB_TYPE={0}", cbSubType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbSubType)

            If cbSystem.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_system_odvodneni={0}", cbSystem.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbSystem)

            If cbState.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_stav={0}", cbState.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbState)

            If cbCalcType.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_vypocet_typ={0}", cbCalcType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbCalcType)

            If cbOverflowShape.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_profil_typ={0}", cbOverflowShape.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbOverflowShape)

            'Naplneni gridu
            FillGridByTableData()
            SetQueryState(False)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:toolSelect_Click", ex, "")
        End Try
    End Sub

#End Region

#Region "Implements IObjectOK"

    ''' <summary>
    ''' Zkraceny zpusob inicializace dialogu - neni naplnovan grid a formular
    ''' </summary>
    ''' <param name="sellatia_id">Objekt pro inicializaci</param>
    Public Sub AccelerateDialogueLoad(ByVal sellatia_id As String)
        ' SetQueryState runs first because it empties _mQuery; the one-ID filter is set after it.
        ' When the form is already visible, the current mode is left unchanged.
        If Me.Visible = False Then SetQueryState(False)

        ' Makes Load skip its own fill. Load or ShowFeature clears the flag and the filter.
        _mAcceleratedLoad = True

        'Vytvorit vyber pro grid
        _mQuery = String.Format("UNEDID = '{0}'", If(sellatia_id Is Nothing, sellatia_id, sellatia_id.Replace("'", "''")))
        FillGridByTableData()
    End Sub


    ''' <summary>
    ''' Zobrazit vybrany objekt 
    ''' </summary>
    Public Sub ShowFeature(ByVal sellatia_id As String)
        'Najit vhodne radky
        Dim list As IEnumerable(Of Object) = From r In DataGrid.Rows
                                             Where String.Equals(CType(r, DataGridViewRow).Cells("UNEDID").Value.ToString(), sellatia_id)
                                             Select r
        ' The form scrolls only when exactly one grid row has this ID (ordinal comparison). With
        ' no match or duplicates, the grid and fields stay as they are.
        If list.Count = 1 Then
            Dim row_index As Integer = CType(list(0), DataGridViewRow).Index
            DataGrid.FirstDisplayedScrollingRowIndex = row_index
            ' Puts the row at the top, makes its first column current, and loads its attributes
            ' into the side fields.
            DataGrid.FirstDisplayedCell = DataGrid(_mFirstVisibleColumnIndex, row_index)
            DataGrid.CurrentCell = DataGrid(_mFirstVisibleColumnIndex, row_index)
            GetDataObjektOK(row_index)
            DataGrid.Focus()
        End If

        'Obnovit deaktivovane vlastnosti
        If _mAcceleratedLoad = True Then
            _mQuery = String.Empty
            _mAcceleratedLoad = False
        End If
    End Sub

    ''' <summary>
    ''' Obnovit udaje v dialogu o vybranem objektu
    ''' </summary>
    ''' <param name="sellatia_id">Identifikator objektu</param>
    Public Sub RefreshFeatureData(ByVal sellatia_id As String)
        ' Refreshes only when the given ID is the feature currently loaded; for any other ID the
        ' call does nothing.
        If String.Equals(_mSellaTiaID, sellatia_id) = True Then
            ShowFeature(sellatia_id)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Priprava dialogu pri jeho prvnim zobrazeni
    ''' </summary>
    Private Sub PrepareDialogueBeforeDisplay()
        ' Binds the five side combos to their lookup tables, with "hodnota" as the value and
        ' "nazev" as the text. GetDataObjektOK and toolSelect_Click read these values back.
        Try
            With cbSubType
                'Vlozit ciselnik
                .Items.Clear()
                .DataSource = sellaTiaService.Table("c_k_preliv_subtype").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With cbSystem
                'Vlozit ciselnik
                .Items.Clear()
                .DataSource = sellaTiaService.Table("c_system_odvodneni").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With cbState
                'Vlozit ciselnik
                .Items.Clear()
                .DataSource = sellaTiaService.Table("c_stav").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With cbCalcType
                'Vlozit ciselnik
                .Items.Clear()
                .DataSource = sellaTiaService.Table("c_k_preliv_vypocet_typ").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With

            With cbOverflowShape
                'Vlozit ciselnik
                .Items.Clear()
                .DataSource = sellaTiaService.Table("c_k_preliv_profil_typ").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:PrepareDialogueBeforeDisplay", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch. It selects the features that match the filter, creates the
    ''' columns, fills every row, and then loads row 0 into the side fields. When the grid ends up
    ''' empty, the side fields keep their old text.
    ''' </summary>
    Private Sub FillGridByTableData(Optional ByVal boolSelectedRecords As Boolean = False)
        Try
            _mRowIndex = -1
            _mSqlDataGrid = String.Empty
            Dim tf As sellaTia.TypeLib.IFeatureTable = sellaTiaService.Table("k_preliv")
            With DataGrid
                .DataSource = Nothing               'Null for databinding
                .ColumnCount = 0                    'Vymazat
                .RowCount = 0                       'Vymazat
                ' A table with no columns produces no grid at all: the headers stay as they were
                ' and no feature is loaded.
                If tf.DataTable.Columns.Count > 0 Then
                    Dim list As List(Of IFeature)
                    If boolSelectedRecords = True Then
                        ' "Selected" mode ignores _mQuery. Otherwise a non-empty _mQuery is
                        ' appended to the enabled filter.
                        _mSqlDataGrid = "SELECTED=True and ENABLED=True"
                    Else
                        _mSqlDataGrid = "ENABLED=True"   'Std - enabled
                        If _mQuery.Length > 0 Then _mSqlDataGrid &= " and " & _mQuery
                    End If

                    _mFirstVisibleColumnIndex = -1
                    list = tf.SelectFeatures(_mSqlDataGrid)
                    If (list IsNot Nothing) AndAlso (list.Count > 0) Then
                        ' The grid is given its row count before the combo columns are added.
                        ' Columns added later get cells in every existing row.
                        .ColumnCount = 1
                        .RowCount = list.Count
                        'Vlozit tabulku a prvni sloupec
                        .Columns(0).Name = "UNEDID"
                        .Columns(0).HeaderText = tf.DataTable.Columns("UNEDID").Caption
                        .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
                        'Dalsi sloupce
                        Dim combo_sub_type As DataGridViewComboBoxColumn = CreateColumnOfType_DataGridViewComboBoxColumn(tf.DataTable.Columns("SUB_TYPE"))
                        .Columns.Add(combo_sub_type)
                        Dim combo_system As DataGridViewComboBoxColumn = CreateColumnOfType_DataGridViewComboBoxColumn(tf.DataTable.Columns("c_system_odvodneni"))
                        .Columns.Add(combo_system)
                        Dim combo_profile_shape As DataGridViewComboBoxColumn = CreateColumnOfType_DataGridViewComboBoxColumn(tf.DataTable.Columns("c_profil_typ"))
                        .Columns.Add(combo_profile_shape)
                        _mFirstVisibleColumnIndex = 0   'Od sloupce unedid

                        Dim sub_type_is_of_DataTypeLong As Boolean = False
                        ' A combo cell shows its text only when its value equals a lookup value of
                        ' the same type. The type of the subtype lookup's "hodnota" column decides
                        ' whether all three columns store Long or Integer.
                        If sellaTiaService.Table("c_k_preliv_subtype").DataTable.Columns("hodnota").DataType Is GetType(Long) Then  'Bude vracet long
                            sub_type_is_of_DataTypeLong = True
                        End If

                        'Naplnit radky daty
                        For r As Integer = 0 To .RowCount - 1
                            .Rows(r).Cells("UNEDID").Value = list(r).DataRow("UNEDID")

                            'Overeni typu hodnota in combo_sub_type a combo_system a combo_profile_shape
                            ' 11.11.2013 aktualizace dle MySQL (int, real) a PostgreSQL (bigint, numeric)
                            ' combo_sub_type a combo_system a combo_profile_shape - TRUE ... DB vraci Long, FALSE ... DB vraci Integer
                            If sub_type_is_of_DataTypeLong = True Then
                                .Rows(r).Cells("SUB_TYPE").Value = Convert.ToInt64(list(r).DataRow("SUB_TYPE"))
                                .Rows(r).Cells("c_system_odvodneni").Value = Convert.ToInt64(list(r).DataRow("c_system_odvodneni"))
                                .Rows(r).Cells("c_profil_typ").Value = Convert.ToInt64(list(r).DataRow("c_profil_typ"))
                            Else
                                .Rows(r).Cells("SUB_TYPE").Value = Convert.ToInt32(list(r).DataRow("SUB_TYPE"))
                                .Rows(r).Cells("c_system_odvodneni").Value = Convert.ToInt32(list(r).DataRow("c_system_odvodneni"))
                                .Rows(r).Cells("c_profil_typ").Value = Convert.ToInt32(list(r).DataRow("c_profil_typ"))
                            End If
                        Next
                    End If

                    'Zobrazit hlavicky a levy sloupec
                    .ColumnHeadersVisible = True
                    .RowHeadersVisible = True
                End If
                'Data doplnene?
                If .RowCount > 0 Then GetDataObjektOK(0)
            End With
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:FillGridByTableData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a read-only lookup column that shows "nazev" and stores "hodnota". Column names
    ''' outside the four handled here get no DataSource.
    ''' </summary>
    Private Function CreateColumnOfType_DataGridViewComboBoxColumn(ByVal dc As System.Data.DataColumn) As DataGridViewComboBoxColumn
        'Vytvorit inicializaci noveho sloupce
        Dim combo As New DataGridViewComboBoxColumn()
        combo.Name = dc.ColumnName          'Nazev objektu
        ' Falls back to the column name when the DataColumn has no caption.
        If dc.Caption.Length > 0 Then
            combo.HeaderText = dc.Caption     'Nazev sloupce 
        Else
            combo.HeaderText = dc.ColumnName  'Nazev sloupca 
        End If
        combo.SortMode = DataGridViewColumnSortMode.NotSortable
        'Vlozit ciselnik
        If String.Equals(dc.ColumnName, "SUB_TYPE") Then    'Ciselnik - Subtype vlozit do editacniho gridu
            combo.DataSource = sellaTiaService.Table("c_k_preliv_subtype").DataTable
        ElseIf String.Equals(dc.ColumnName, "c_vypocet_typ") Then  'Ciselnik - Typ vypoctu krivky
            combo.DataSource = sellaTiaService.Table("c_k_preliv_vypocet_typ").DataTable
        ElseIf String.Equals(dc.ColumnName, "c_system_odvodneni") Then  'Ciselnik - Typ odvodnovacího systému
            combo.DataSource = sellaTiaService.Table("c_system_odvodneni").DataTable
        ElseIf String.Equals(dc.ColumnName, "c_profil_typ") Then
            combo.DataSource = sellaTiaService.Table("c_k_preliv_profil_typ").DataTable
        End If
        combo.ValueMember = "hodnota"       'Sloupec hodnot ciselniku
        combo.DisplayMember = "nazev"       'Sloupec zobrazovanych dat v combokboxu 
        combo.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton 'Zpusob zobrazovani combokboxu v jeho sloupci
        combo.FlatStyle = FlatStyle.Flat    'Zpusob vykresleni 
        Return combo
    End Function

    Private Sub SetQueryState(ByVal boolQuery As Boolean)
        ' Always empties _mQuery, whichever mode is set.
        _mQuery = ""
        _mIsQuery = boolQuery
        toolQuery.Checked = _mIsQuery
        toolSelect.Visible = _mIsQuery
        ' The node, curve and sewer boxes are editable only in query mode. Outside it, only the
        ' pickers and GetDataObjektOK fill them.
        txtFromNode.Enabled = _mIsQuery     'Doplneneni odkazu - horni souradnice
        txtToNode.Enabled = _mIsQuery       'Doplneneni odkazu - dolni souradnice
        txt_QH.Enabled = _mIsQuery
        txtSewer.Enabled = _mIsQuery
        ' Apply and Cancel are hidden during a query, and Select is shown instead.
        TableLayoutPanel1.Visible = Not _mIsQuery
    End Sub

    Private Sub GetDataObjektOK(ByVal row_index As Integer)
        ' Negative indexes, from header clicks, are ignored.
        If row_index >= 0 Then
            Try
                _mRowIndex = row_index
                'Kontroly
                If DataGrid.Columns.Contains("UNEDID") Then
                    _mSellaTiaID = DataGrid.Rows(row_index).Cells("UNEDID").Value.ToString()
                    Dim objB As IFeature = sellaTiaService.Table("k_preliv").Feature(_mSellaTiaID)
                    ' Highlights the feature on the map. The highlight stays until the form closes
                    ' or query mode starts.
                    sellaTiaService.HighlightFeature("k_preliv", objB.Index, True)
                    Dim snsource As IFeature = GetPipeUpstreamNode(objB)
                    ' Integer.MaxValue means no value, here and for every getter below. With no
                    ' upstream node it stays at that value, and the crest height is left blank.
                    Dim _WeirInvertLevel As Double = Integer.MaxValue
                    If (snsource IsNot Nothing) Then
                        txtFromNode.Text = snsource.sellaTiaID
                        txtFromNode.Tag = snsource.sellaTiaID
                        _WeirInvertLevel = GetNodeInvertLevel(snsource)
                    Else
                        txtFromNode.Text = ""
                        txtFromNode.Tag = Nothing
                    End If
                    Dim sntarget As IFeature = GetPipeDownstreamNode(objB)
                    If (sntarget IsNot Nothing) Then
                        txtToNode.Text = sntarget.sellaTiaID
                        txtToNode.Tag = sntarget.sellaTiaID
                    Else
                        txtToNode.Text = ""
                        txtToNode.Tag = Nothing
                    End If
                    txtSellaTiaID.Text = objB.sellaTiaID
                    Dim intValue As Integer = objB.SubType
                    sellaTiaObvebexMain.ClearComboBox(cbSubType)
                    ' The subtype is applied with no missing-value check, unlike the combos that
                    ' follow.
                    cbSubType.SelectedValue = intValue
                    intValue = GetWeirNetType(objB)
                    sellaTiaObvebexMain.ClearComboBox(cbSystem)
                    ' Missing values select -1 instead of a lookup entry.
                    If intValue <> Integer.MaxValue Then
                        cbSystem.SelectedValue = intValue
                    Else
                        cbSystem.SelectedValue = -1
                    End If
                    intValue = GetWeirState(objB)
                    sellaTiaObvebexMain.ClearComboBox(cbState)
                    If intValue <> Integer.MaxValue Then
                        cbState.SelectedValue = intValue
                    Else
                        cbState.SelectedValue = -1
                    End If
                    intValue = GetWeirComputationType(objB)
                    sellaTiaObvebexMain.ClearComboBox(cbCalcType)
                    If intValue <> Integer.MaxValue Then
                        cbCalcType.SelectedValue = intValue
                        ' The Q-H tool is shown only for calculation type 4, as in
                        ' cbCalcType_SelectedIndexChanged.
                        If intValue = 4 Then 'Qh krivka
                            toolQH.Visible = True
                        Else
                            toolQH.Visible = False
                        End If
                    Else
                        cbCalcType.SelectedValue = -1
                    End If
                    Dim valueCalcs As Double = GetWeirComputationValue(objB)
                    If valueCalcs <> Integer.MaxValue Then
                        ' Numbers are shown rounded to 3 decimals, for example 12.34567 as
                        ' "12.346".
                        txtCalcValue.Text = Math.Round(valueCalcs, 3).ToString()
                    Else
                        txtCalcValue.Text = String.Empty
                    End If
                    txt_QH.Text = GetWeirCurveName(objB)
                    intValue = GetWeirOverflowShape(objB)
                    sellaTiaObvebexMain.ClearComboBox(cbOverflowShape)
                    If intValue <> Integer.MaxValue Then
                        cbOverflowShape.SelectedValue = intValue
                    Else
                        cbOverflowShape.SelectedValue = -1
                    End If
                    txtProfileName.Text = GetPipeProfileName(objB)
                    valueCalcs = GetWeirOverflowWidth(objB)
                    If valueCalcs <> Integer.MaxValue Then
                        txtWidth.Text = Math.Round(valueCalcs, 3).ToString()
                    Else
                        txtWidth.Text = String.Empty
                    End If
                    valueCalcs = GetWeirOverflowHeight(objB)
                    If valueCalcs <> Integer.MaxValue Then
                        txtHeight.Text = Math.Round(valueCalcs, 3).ToString()
                    Else
                        txtHeight.Text = String.Empty
                    End If
                    valueCalcs = GetWeirCrestLevel(objB)
                    If valueCalcs <> Integer.MaxValue Then
                        txtCrestLevel.Text = Math.Round(valueCalcs, 3).ToString()
                        ' The crest height is the crest level minus the upstream node's invert
                        ' level. For example, 245.300 - 244.100 gives "1.2".
                        If _WeirInvertLevel <> Integer.MaxValue Then 'txtCrestLevel OK
                            txtCrestHeight.Text = Math.Round(valueCalcs - _WeirInvertLevel, 3).ToString()
                        Else
                            txtCrestHeight.Text = String.Empty
                        End If
                    Else
                        txtCrestLevel.Text = String.Empty
                        txtCrestHeight.Text = String.Empty
                    End If
                    txtSewer.Text = GetPipeSewerName(objB)
                    txtNote.Text = GetPipeNote(objB)
                End If
            Catch ex As Exception
                GlobalWriteError("sellaTiaObvebexObjektOK:GetDataObjektOK", ex, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the side fields into the loaded feature: connections, ID, lookup values, numbers and
    ''' texts. The Finally block then reloads the fields from the stored feature.
    ''' </summary>
    Private Sub SetDataObjektOK()
        Dim reload_grid As Boolean = False
        Try
            ' Nothing is loaded, for example in query mode. Finally still runs and calls
            ' ShowFeature with the empty ID.
            If _mSellaTiaID.Length < 1 Then
                Exit Sub
            End If

            Dim selected_value As Integer = -1
            Dim selected_double As Double = 0.0
            Dim objectBF As IFeature = sellaTiaService.Table("k_preliv").Feature(_mSellaTiaID)
            Dim objC As IFeatureConnection = objFactory.GetNewFeatureConnection("", "") 'snsource
            ' A node is written only when both Text and Tag are set. Otherwise a new connection
            ' from GetNewFeatureConnection("", "") is assigned.
            If txtFromNode.Text.Length > 0 AndAlso txtFromNode.Tag IsNot Nothing Then
                objC.FeatureTable = "k_uzel"
                objC.FeatureID = txtFromNode.Tag.ToString()
            End If
            objectBF.FromConnection = objC
            objC = objFactory.GetNewFeatureConnection("", "") 'sntarget
            If txtToNode.Text.Length > 0 AndAlso txtToNode.Tag IsNot Nothing Then
                objC.FeatureTable = "k_uzel"
                objC.FeatureID = txtToNode.Tag.ToString()
            End If
            objectBF.ToConnection = objC

            Dim _TmpSellaTiaID As String = objectBF.sellaTiaID
            ' Renaming goes through the feature, which carries the new ID to the connections that
            ' name it. If the grid is empty, it is reloaded in Finally, after the fields are written,
            ' with just the renamed feature, so ShowFeature can find a row.
            objectBF.sellaTiaID = txtSellaTiaID.Text
            _mSellaTiaID = objectBF.sellaTiaID
            ' Only a real ID change updates the text box, triggers the grid reload and renames
            ' connected objects.
            If String.Equals(_TmpSellaTiaID, _mSellaTiaID) = False Then
                txtSellaTiaID.Text = _mSellaTiaID
                If DataGrid.Rows.Count < 1 Then 'Vyber jediny objekt
                    reload_grid = True
                End If
                DoRenamingInConnectedObjects(_TmpSellaTiaID, _mSellaTiaID)
            End If
            selected_value = -1
            If (cbSubType.SelectedItem IsNot Nothing) AndAlso (cbSubType.ValueMember.Length > 0) Then
                ' The value is read from the selected DataRowView's value column. A value that is
                ' not an integer becomes -1, for example "3" gives 3 and "x" gives -1.
                If Not Integer.TryParse(CType(cbSubType.SelectedItem, DataRowView).Row(cbSubType.ValueMember).ToString(), selected_value) Then
                    selected_value = -1
                End If
            End If
            ' The subtype is written only when it differs from the stored value. The grid cell is
            ' updated in the same step.
            If objectBF.SubType <> selected_value Then
                'Update subtype
                objectBF.SubType = selected_value

                'Sloupec combo je typu int nebo long. V gridu eviduji po typu int ale DB zaznam je typu long: 11.11.2013
                If _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value.GetType() Is GetType(Integer) Then
                    DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value = selected_value
                ElseIf _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value.GetType() Is GetType(Long) Then
                    DataGrid.Rows(_mRowIndex).Cells("SUB_TYPE").Value = CType(selected_value, Long)
                End If
            End If
            selected_value = -1
            If (cbSystem.SelectedItem IsNot Nothing) AndAlso (cbSystem.ValueMember.Length > 0) Then
                If Not Integer.TryParse(CType(cbSystem.SelectedItem, DataRowView).Row(cbSystem.ValueMember).ToString(), selected_value) Then
                    selected_value = -1
                End If
            End If
            ' Unlike the subtype, the drainage system is written every time.
            SetWeirNetType(objectBF, selected_value)

            'Sloupec combo je typu int nebo long. V gridu eviduji po typu int ale DB zaznam je typu long: 11.11.2013
            If _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("c_system_odvodneni").Value.GetType() Is GetType(Integer) Then
                DataGrid.Rows(_mRowIndex).Cells("c_system_odvodneni").Value = selected_value
            ElseIf _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("c_system_odvodneni").Value.GetType() Is GetType(Long) Then
                DataGrid.Rows(_mRowIndex).Cells("c_system_odvodneni").Value = CType(selected_value, Long)
            End If
            selected_value = -1
            If (cbState.SelectedItem IsNot Nothing) AndAlso (cbState.ValueMember.Length > 0) Then
                If Not Integer.TryParse(CType(cbState.SelectedItem, DataRowView).Row(cbState.ValueMember).ToString(), selected_value) Then
                    selected_value = -1
                End If
            End If
            SetWeirState(objectBF, selected_value)
            selected_value = -1
            If (cbCalcType.SelectedItem IsNot Nothing) AndAlso (cbCalcType.ValueMember.Length > 0) Then
                If Not Integer.TryParse(CType(cbCalcType.SelectedItem, DataRowView).Row(cbCalcType.ValueMember).ToString(), selected_value) Then
                    selected_value = -1
                End If
            End If
            SetWeirComputationType(objectBF, selected_value)
            ' The Q-H tool follows the calculation type just saved.
            If selected_value = 4 Then 'Qh krivka
                toolQH.Visible = True
            Else
                toolQH.Visible = False
            End If
            selected_value = -1
            If (cbOverflowShape.SelectedItem IsNot Nothing) AndAlso (cbOverflowShape.ValueMember.Length > 0) Then
                If Not Integer.TryParse(CType(cbOverflowShape.SelectedItem, DataRowView).Row(cbOverflowShape.ValueMember).ToString(), selected_value) Then
                    selected_value = -1
                End If
            End If
            SetWeirOverflowShape(objectBF, selected_value)

            'Sloupec combo je typu int nebo long. V gridu eviduji po typu int ale DB zaznam je typu long: 11.11.2013
            If _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("c_profil_typ").Value.GetType() Is GetType(Integer) Then
                DataGrid.Rows(_mRowIndex).Cells("c_profil_typ").Value = selected_value
            ElseIf _mRowIndex > -1 AndAlso DataGrid.Rows(_mRowIndex).Cells("c_profil_typ").Value.GetType() Is GetType(Long) Then
                DataGrid.Rows(_mRowIndex).Cells("c_profil_typ").Value = CType(selected_value, Long)
            End If

            ' An empty or unparsable number stores Integer.MaxValue, which GetDataObjektOK shows
            ' as a blank field. Double.TryParse uses the current culture's decimal separator.
            If (txtCalcValue.Text.Length > 0) AndAlso (Double.TryParse(txtCalcValue.Text, selected_double) = True) Then
                SetWeirComputationValue(objectBF, selected_double)
            Else
                SetWeirComputationValue(objectBF, Integer.MaxValue)
            End If
            SetPipeProfileName(objectBF, txtProfileName.Text)
            If (txtWidth.Text.Length > 0) AndAlso (Double.TryParse(txtWidth.Text, selected_double) = True) Then
                SetWeirOverflowWidth(objectBF, selected_double)
            Else
                SetWeirOverflowWidth(objectBF, Integer.MaxValue)
            End If
            If (txtHeight.Text.Length > 0) AndAlso (Double.TryParse(txtHeight.Text, selected_double) = True) Then
                SetWeirOverflowHeight(objectBF, selected_double)
            Else
                SetWeirOverflowHeight(objectBF, Integer.MaxValue)
            End If
            If (txtCrestLevel.Text.Length > 0) AndAlso (Double.TryParse(txtCrestLevel.Text, selected_double) = True) Then
                SetWeirCrestLevel(objectBF, selected_double)
            Else
                SetWeirCrestLevel(objectBF, Integer.MaxValue)
            End If
            SetWeirCurveName(objectBF, txt_QH.Text)
            SetPipeSewerName(objectBF, txtSewer.Text)
            SetPipeNote(objectBF, txtNote.Text)

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexObjektOK:SetDataObjektOK", ex, "")
        Finally
            'Obnovit editacni formular aktualizovanym prvkem
            If reload_grid = True Then AccelerateDialogueLoad(_mSellaTiaID)
            ' Reloads the side fields from the feature. This only works when a grid row with the
            ' current ID exists.
            ShowFeature(_mSellaTiaID)
            ' Refreshes the open long-profile forms so they show the new values.
            RefreshAllLongProfForms()
        End Try
    End Sub

    ''' <summary>
    ''' Called with the old and new ID after each rename, by SetDataObjektOK and toolRename_Click.
    ''' </summary>
    Private Sub DoRenamingInConnectedObjects(ByVal old_name As String, ByVal new_name As String)
        'Prejmenovat retezcem old_name ve vasbe spojenych objektech na hodnotu new_name 
        ' The connections that name old_name follow the rename in the feature's sellaTiaID; nothing else is renamed here.
    End Sub

    ''' <summary>
    ''' Gets the features for the grid's UNEDID values, in row order. Rows with no matching feature
    ''' are skipped, so there can be fewer features than rows.
    ''' </summary>
    Private Function GetListOfDisplayedFeatures() As List(Of IFeature)
        Dim list As List(Of IFeature) = Nothing
        If (DataGrid.RowCount > 0) AndAlso (DataGrid.ColumnCount > 0) AndAlso (DataGrid.Columns.Contains("UNEDID")) Then
            Dim sellatiaID As String = String.Empty
            Dim feature As IFeature = Nothing
            For r As Integer = 0 To DataGrid.RowCount - 1
                'Overit objekt
                sellatiaID = DataGrid.Rows(r).Cells("UNEDID").Value.ToString()
                feature = sellaTiaService.Table("k_preliv").Feature(sellatiaID)
                If (feature IsNot Nothing) Then
                    If (list Is Nothing) Then list = New List(Of IFeature)
                    list.Add(feature)
                End If
            Next
        End If
        ' Returns Nothing rather than an empty list when the grid is empty or no row matches a
        ' feature.
        Return list
    End Function

    Private Sub txt_QH_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_QH.TextChanged
    End Sub

    Private Sub lbl_QH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_QH.Click
    End Sub
End Class
