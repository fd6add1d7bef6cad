' Edits pump features of the k_cerpadlo table in a Windows Forms dialog: a grid lists the pumps
' that match a filter, and the fields beside it show and edit the row picked in it.
' FillGridByTableData builds the grid from a filter made of _mQuery or the map selection.
' GetDataObjektCS then loads a row's attributes into the controls and highlights the pump, and
' SetDataObjektCS writes the controls back through sellaTiaObvebexAttributes when Apply is
' clicked. A query mode, switched by toolQuery and run by toolSelect, reuses the same fields as
' filter inputs that become _mQuery. Callers may call AccelerateDialogueLoad before showing the
' form, so that Load skips its own full fill, and ShowFeature to jump to one pump; both rely on
' _mQuery and _mAcceleratedLoad, which Load or ShowFeature reset afterwards.
Imports sellaTia.TypeLib
Imports sellaTia.Common

Friend Class sellaTiaObvebexObjektCS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid row whose pump is loaded in the fields; -1 while the grid is empty or nothing is
    ''' picked, which stops SetDataObjektCS from writing back into grid cells.
    ''' </summary>
    Private _mRowIndex As Integer = -1
    ''' <summary>
    ''' Id of the pump loaded in the fields and highlighted on the map; empty when none is loaded,
    ''' which makes Apply, the close handler and toolQuery skip their work on it.
    ''' </summary>
    Private _mSellaTiaID As String = String.Empty
    Private _mIsFillingGrid As Boolean = False
    ''' <summary>
    ''' Column used when ShowFeature scrolls to and focuses a row; FillGridByTableData resets it to
    ''' -1 and sets it to 0 once it has created columns.
    ''' </summary>
    Private _mFirstVisibleColumnIndex As Integer = -1
    ''' <summary>
    ''' True while the fields act as filter inputs rather than as the attributes of one pump;
    ''' SetQueryState keeps the toolbar and the enabled text boxes in step with it.
    ''' </summary>
    Private _mIsQuery As Boolean = False
    ''' <summary>
    ''' Extra filter fragment that FillGridByTableData joins to "ENABLED=True" with " and ";
    ''' SetQueryState wipes it, so it must be set after that call and before the fill.
    ''' </summary>
    Private _mQuery As String
    ''' <summary>
    ''' Complete filter of the last grid fill, kept so that toolDataOut can select the same set of
    ''' features on the map.
    ''' </summary>
    Private _mSqlDataGrid As String = String.Empty
    ''' <summary>
    ''' Set by AccelerateDialogueLoad so that Load neither resets the query nor refills the grid;
    ''' Load or ShowFeature clear it together with the one-off query.
    ''' </summary>
    Private _mAcceleratedLoad As Boolean = False

    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With Me.DataGrid
            ' Columns are built by hand in FillGridByTableData, so automatic columns and user row
            ' edits are turned off and the grid starts with no rows or columns.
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

    ''' <summary>
    ''' Order matters here: the combos are bound to their code tables before any fill, because
    ''' GetDataObjektCS selects combo entries by value and needs those tables in place.
    ''' </summary>
    Private Sub sellaTiaObvebexObjektCS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.DataGrid.Tag = "DONOTTRANSLATE"

            'update the language of the form
            sellaTiaObvebexMain.UpdateLanguageOfForm(Me)

            'configure the dialogue before display
            Me.PrepareDialogueBeforeDisplay()
            'loading was not accelerated
            If Me._mAcceleratedLoad = False Then
                ' Resetting the query state before the fill clears _mQuery, so an ordinary open
                ' lists every enabled pump.
                Me.SetQueryState(False)
                Me.FillGridByTableData()
            End If
            'disable the loading acceleration after the load event
            If Me._mAcceleratedLoad = True Then
                ' After a fast load, the one-pump filter is dropped here, so a later refill such
                ' as toggling query mode lists all pumps again.
                Me._mQuery = String.Empty
                Me._mAcceleratedLoad = False
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:sellaTiaObvebexObjektCS_Load", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexObjektCS_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Keeps the split container 25 px from the right edge and 5 px above the bottom panel;
            ' for example, width 800 and a left of 10 give a width of 765.
            Me.scMain.Width = Me.Width - Me.scMain.Left - 25
            Me.scMain.Height = Me.TableLayoutPanel1.Top - Me.scMain.Top - 5
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:sellaTiaObvebexObjektCS_Resize", ex, "")
        End Try
    End Sub

    Private Sub sellaTiaObvebexObjektCS_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Turns off the map highlight that GetDataObjektCS switched on for the loaded pump, so
            ' the highlight does not outlive the form.
            If Me._mSellaTiaID.Length > 0 Then
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_cerpadlo", sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(Me._mSellaTiaID).Index, False)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:sellaTiaObvebexObjektCS_FormClosing", ex, "")
        End Try
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Apply does nothing until a pump is loaded; after writing, the property grid is refreshed
        ' so that it shows the new values.
        If Not Me._mSellaTiaID Is Nothing AndAlso Me._mSellaTiaID.Length > 0 Then
            Me.SetDataObjektCS()
            sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DataGrid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid.CellMouseClick
        ' Header clicks arrive with RowIndex -1, which GetDataObjektCS ignores, so only data rows
        ' load a pump.
        Me.GetDataObjektCS(e.RowIndex)
    End Sub

    Private Sub DataGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid.KeyUp
        If e.KeyCode = Keys.C AndAlso e.Control Then
            ' Ctrl+C copies the grid content through the shared helper rather than through the
            ' grid's default copy.
            sellaTiaObvebexMain.DataGridViewCopyData(Me.DataGrid)
        End If
    End Sub

    Private Sub cbCalcType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCalcType.SelectedIndexChanged
        Try
            ' The guard skips events fired while the combo is bound but ValueMember is still
            ' empty, when SelectedValue is not the numeric code yet. Values 1 and 2 enable
            ' constant flow. Values 3 and 4 show the curve picker instead, and -1 disables both.
            If Not Me.cbCalcType.SelectedItem Is Nothing AndAlso Me.cbCalcType.ValueMember.Length > 0 Then
                Select Case CInt(Me.cbCalcType.SelectedValue)
                    Case -1
                        Me.txtQconst.Enabled = False
                        Me.btn_dHQ.Visible = False

                    Case 1 'konstantní průtok
                        Me.txtQconst.Enabled = True
                        Me.btn_dHQ.Visible = False

                    Case 2 'topbox
                        Me.txtQconst.Enabled = True
                        Me.btn_dHQ.Visible = False

                    Case 3, 4 'čerpací křivka [m3/s]
                        Me.txtQconst.Enabled = False
                        Me.btn_dHQ.Visible = True

                    Case Else
                        Me.cbCalcType.SelectedIndex = 0 'základní typ výpočtu
                End Select
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:cbCalcType_SelectedIndexChanged", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a modal list of k_uzel features keyed by UNEDID, with the current upstream node
    ''' preselected. On OK, the chosen id goes into both Text and Tag, because SetDataObjektCS
    ''' builds the connection from Tag and uses Text only to decide whether a connection exists.
    ''' </summary>
    Private Sub btnFromNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFromNode.Click
        Try
            Dim frmListOfNodes As New sellaTia.Common.sellaTiaList
            frmListOfNodes.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_manholes")
            frmListOfNodes.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)
            'vybrat aktuálně nastavenou šachtu
            If Me.txtFromNode.Text.Length > 0 Then
                frmListOfNodes.SetSelectedBySellaTiaId(Me.txtFromNode.Text)
            End If

            frmListOfNodes.ShowDialog(Me)

            If frmListOfNodes.DialogResult = Windows.Forms.DialogResult.OK Then
                If frmListOfNodes.SelectedSellatiaID.Length > 0 Then
                    Me.txtFromNode.Text = frmListOfNodes.SelectedSellatiaID
                    Me.txtFromNode.Tag = frmListOfNodes.SelectedSellatiaID
                End If
            End If

            frmListOfNodes.Close()
            frmListOfNodes.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:btnFromNode_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same picker as btnFromNode_Click, for the downstream node; Tag again carries the id that
    ''' SetDataObjektCS writes to ToConnection.
    ''' </summary>
    Private Sub btnToNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToNode.Click
        Try
            Dim frmListOfNodes As New sellaTia.Common.sellaTiaList
            frmListOfNodes.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_manholes")
            frmListOfNodes.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)
            'vybrat aktuálně nastavenou šachtu
            If Me.txtToNode.Text.Length > 0 Then
                frmListOfNodes.SetSelectedBySellaTiaId(Me.txtToNode.Text)
            End If

            frmListOfNodes.ShowDialog(Me)

            If frmListOfNodes.DialogResult = Windows.Forms.DialogResult.OK Then
                If frmListOfNodes.SelectedSellatiaID.Length > 0 Then
                    Me.txtToNode.Text = frmListOfNodes.SelectedSellatiaID
                    Me.txtToNode.Tag = frmListOfNodes.SelectedSellatiaID
                End If
            End If

            frmListOfNodes.Close()
            frmListOfNodes.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:btnToNode_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the curve list only when the calculation type is 3. The pump subtype then chooses the
    ''' curve kind: 1 lists HQ curves and 2 lists dHQ curves from c_data, filtered on typ equal to
    ''' the enum's integer. Any other subtype leaves without showing a list. The chosen curve's id
    ''' is written to txt_dHQ and reaches the pump only on Apply.
    ''' </summary>
    Private Sub btn_dHQ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_dHQ.Click
        Dim frmListOfQH As sellaTia.Common.sellaTiaList = Nothing
        Try
            frmListOfQH = New sellaTia.Common.sellaTiaList
            frmListOfQH.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_dHQ_curves")
            Dim obj_type As enumDataType = enumDataType.dHQ
            If Not Me.cbCalcType.SelectedItem Is Nothing AndAlso Me.cbCalcType.ValueMember.Length > 0 Then
                Dim val As Integer = -1
                ' The code is read from the bound DataRowView under ValueMember rather than from
                ' SelectedValue; a value that does not parse counts as -1, which matches no branch
                ' below.
                If Integer.TryParse(CType(Me.cbCalcType.SelectedItem, DataRowView).Row(Me.cbCalcType.ValueMember).ToString, val) = False Then
                    val = -1
                End If

                If val = 3 Then 'čerpací křivka [m3/s]
                    If Integer.TryParse(CType(Me.cbSubType.SelectedItem, DataRowView).Row(Me.cbSubType.ValueMember).ToString, val) = False Then
                        val = -1
                    End If

                    If val = 1 Then
                        obj_type = enumDataType.HQ 'input křivka průtok - výška hladiny pro čerpání (vstupní kóta)
                    ElseIf val = 2 Then
                        obj_type = enumDataType.dHQ 'input křivka průtok - výška rozdílu hladin pro čerpání (vstupní kóta)
                    Else
                        Exit Sub
                    End If

                    frmListOfQH.ListAllFeatures("c_data", "nazev", String.Format("typ={0}", CInt(obj_type)), Nothing)
                    'vybrat aktuálně nastavenou křivku
                    If Me.txt_dHQ.Text.Length > 0 Then
                        frmListOfQH.SetSelectedByListedText(Me.txt_dHQ.Text)
                    End If

                    frmListOfQH.ShowDialog(Me)

                    If frmListOfQH.DialogResult = DialogResult.OK Then
                        If frmListOfQH.SelectedIndex > -1 Then
                            Me.txt_dHQ.Text = frmListOfQH.SelectedSellatiaID
                        End If
                    End If

                    frmListOfQH.Close()
                    frmListOfQH.Dispose()
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:btn_dHQ_Click", ex, "")
        Finally
            If Not frmListOfQH Is Nothing Then
                frmListOfQH.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Picks a sewer by name from c_stoka. The chosen name is read back from the c_stoka DataTable
    ''' at SelectedIndex, so this relies on the list showing rows in the same order as that table.
    ''' </summary>
    Private Sub btnSewer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSewer.Click
        Try
            Dim frmListOfSewer As New sellaTia.Common.sellaTiaList
            frmListOfSewer.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_sewer_pipelines")
            frmListOfSewer.ListAllFeatures("c_stoka", "nazev", Nothing, Nothing)
            'vybrat aktuálně nastavený druh stoky
            If Me.txtSewer.Text.Length > 0 Then
                frmListOfSewer.SetSelectedByListedText(Me.txtSewer.Text)
            End If

            frmListOfSewer.ShowDialog(Me)

            If frmListOfSewer.DialogResult = Windows.Forms.DialogResult.OK Then
                If frmListOfSewer.SelectedIndex > -1 Then
                    Me.txtSewer.Text = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Rows(frmListOfSewer.SelectedIndex)("nazev").ToString
                End If
            End If

            frmListOfSewer.Close()
            frmListOfSewer.Dispose()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:btnSewer_Click", ex, "")
        End Try
    End Sub

    Private Sub toolFce_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolFce.ButtonClick
        ' Clicking the main part of the split button opens its drop-down, so both parts of the
        ' button act the same.
        Me.toolFce.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Opens the relation data editor for the pump's curve, creating the curve first if it is not
    ''' yet defined; this acts only when the calculation type is 3.
    ''' </summary>
    Private Sub tool_dHQ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tool_dHQ.Click
        Dim val As Integer = -1
        If Not Me.cbCalcType.SelectedItem Is Nothing AndAlso Me.cbCalcType.ValueMember.Length > 0 Then
            If Integer.TryParse(CType(Me.cbCalcType.SelectedItem, DataRowView).Row(Me.cbCalcType.ValueMember).ToString, val) = False Then
                val = -1
            End If
        End If

        If val = 3 Then 'čerpací křivka [m3/s]
            Dim curve_name As String = Me.txt_dHQ.Text
            ' With no curve name, one is proposed from the pump id and the next data table id; for
            ' example, pump P1 with next id 17 gives "P1_pump_17". The result is cut to 40
            ' characters.
            If curve_name.Length < 1 Then
                'popisek nenalezen navrhnout popisek ze jména objektu
                curve_name = String.Format("{0}_pump_{1}", Me.txtSellaTiaID.Text, sellaTiaObvebexMain.CommonData.GetNextObjectIdOfDataTable())
                If curve_name.Length > 40 Then
                    curve_name = curve_name.Substring(0, 40)
                End If
            End If

            ' The curve kind defaults to dHQ and changes only when subtype 1 selects HQ; an
            ' unreadable subtype keeps dHQ.
            Dim curve_type As enumDataType = enumDataType.dHQ '2
            If Not Me.cbSubType.SelectedItem Is Nothing AndAlso Me.cbSubType.ValueMember.Length > 0 Then
                Dim sub_type As Integer = -1
                If Integer.TryParse(CType(Me.cbSubType.SelectedItem, DataRowView).Row(Me.cbSubType.ValueMember).ToString, sub_type) = False Then
                    sub_type = -1
                End If

                If sub_type = 1 Then
                    curve_type = enumDataType.HQ 'input křivka průtok - výška hladiny pro čerpání(vstupní kóta)
                ElseIf sub_type = 2 Then
                    curve_type = enumDataType.dHQ 'input křivka průtok - výška rozdílu hladin pro čerpání(vstupní kóta)
                End If
            End If

            ' A new curve is seeded only when no curve of this name and kind exists, so an
            ' existing curve is opened unchanged.
            If sellaTiaObvebexMain.CommonData.IsRelationDataDefined(curve_name, curve_type) = False Then
                Dim invert_level As Double = 0
                ' Only an HQ curve starts from the upstream node's invert level. A missing node,
                ' or the Integer.MaxValue marker for no level, leaves the base at 0.
                If curve_type = enumDataType.HQ Then
                    Dim node As sellaTia.TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(Me._mSellaTiaID))
                    If Not node Is Nothing Then
                        invert_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)

                        If invert_level = Integer.MaxValue Then
                            invert_level = 0
                        End If
                    End If
                End If

                ' Constant flow seeds the new curve; empty or unparsable text falls back to 0.01,
                ' since TryParse writes 0 to the variable when it fails.
                Dim const_flow As Double = 0.01
                If Double.TryParse(Me.txtQconst.Text, const_flow) = False Then
                    const_flow = 0.01
                End If

                Dim new_curve As List(Of List(Of Double)) = sellaTiaObvebexMain.CommonData.CreateNewRelationData(curve_type, 10, invert_level, const_flow)
                ' The generated name is put into txt_dHQ only after the curve is stored, and it is
                ' saved on the pump only when Apply runs SetDataObjektCS.
                sellaTiaObvebexMain.CommonData.SetRelationData(curve_name, curve_type, new_curve)

                Me.txt_dHQ.Text = curve_name
            End If

            Dim dialogue As New sellaTia.Common.sellaTiaRelationData
            ' Quotes in the name are doubled for the filter, so O'Neil becomes O''Neil; the kind
            ' is passed as the enum's integer, as in btn_dHQ_Click.
            dialogue.ShowSelectedByQuery(String.Format("nazev='{0}' and typ={1}", curve_name.Replace("'", "''"), Convert.ToInt32(curve_type)))
            dialogue.ShowDialog(Me)
            dialogue.Dispose()
        End If
    End Sub

    Private Sub toolDataIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolDataIn.Click
        Try
            'jedná se o import dat z GISu možnost zadat QBE funkci
            Me.SetQueryState(False)
            ' Lists only the pumps currently selected on the map (the SELECTED=True filter); the
            ' reset query state means no extra filter is joined.
            Me.FillGridByTableData(True)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:toolDataIn_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the filter of the last grid fill against k_cerpadlo and marks each match as
    ''' Selected, then redraws the map. Nothing happens before the first fill, when _mSqlDataGrid is
    ''' still empty.
    ''' </summary>
    Private Sub toolDataOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolDataOut.Click
        Try
            If Me._mSqlDataGrid.Length > 0 Then
                Dim sl_features As List(Of IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").SelectFeatures(Me._mSqlDataGrid)
                If sl_features.Count > 0 Then
                    For i As Integer = 0 To sl_features.Count - 1
                        sl_features(i).Selected = True
                    Next
                End If
                sellaTiaObvebexMain.sellaTiaService.Redraw()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:toolDataOut_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Renames the pumps currently listed in the grid. The code treats list_of_names as the ids
    ''' from before the rename, index-aligned with sl_features, whose features carry the new ids
    ''' afterwards. That old-to-new mapping updates the loaded id, the grid cells and linked
    ''' objects.
    ''' </summary>
    Private Sub toolRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolRename.Click
        Try
            Dim sl_features As List(Of IFeature) = Me.GetListOfDisplayedFeatures()
            If Not sl_features Is Nothing AndAlso sl_features.Count > 0 Then
                Dim list_of_names As List(Of String) = Nothing
                'let the user rename the selected stuff
                sellaTiaObvebexMain.RenameListOfFeatures(Me, sl_features, list_of_names)

                If list_of_names Is Nothing = False Then
                    If Me._mSellaTiaID.Length > 0 Then
                        Dim row_index As Integer = list_of_names.IndexOf(Me._mSellaTiaID)
                        If row_index > -1 Then
                            Me._mSellaTiaID = sl_features(row_index).sellaTiaID
                        End If
                    End If

                    ' Grid cells are renamed only when every row resolved to a feature.
                    ' GetListOfDisplayedFeatures skips ids it cannot find, and then indexes into
                    ' sl_features would no longer line up with the grid rows.
                    If Me.DataGrid.RowCount = sl_features.Count Then
                        Dim feature_index As Integer = 0
                        For row_index As Integer = 0 To Me.DataGrid.RowCount - 1
                            feature_index = list_of_names.IndexOf(Me.DataGrid.Item("UNEDID", row_index).Value.ToString)
                            If feature_index > -1 Then
                                'provést přejmenování ve spojených tabulkách
                                Me.DoRenamingInConnectedObjects(list_of_names(feature_index), sl_features(feature_index).sellaTiaID)
                                Me.DataGrid.Item("UNEDID", row_index).Value = sl_features(feature_index).sellaTiaID
                            End If
                        Next
                    End If

                    ' Reloads the current row so that the fields show the renamed id and its data.
                    If Me._mRowIndex > -1 Then
                        Me.GetDataObjektCS(Me._mRowIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:toolRename_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles query mode. Entering it unloads the pump, empties the grid and blanks every field,
    ''' so that the same controls can take filter values. Leaving it refills the grid; SetQueryState
    ''' cleared _mQuery when query mode was entered, so the refill is not narrowed by an old filter.
    ''' </summary>
    Private Sub toolQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolQuery.Click
        Try
            If Me._mSellaTiaID.Length > 0 Then
                ' The highlight is removed before _mSellaTiaID is cleared below, otherwise the
                ' pump would stay highlighted with no id to switch it off.
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_cerpadlo", sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(Me._mSellaTiaID).Index, False)
            End If

            If Me._mIsQuery = True Then
                Me._mIsQuery = False
                Me.FillGridByTableData(False)
            Else
                Me._mIsQuery = True
                Me._mSellaTiaID = String.Empty

                Me.DataGrid.DataSource = Nothing
                Me.DataGrid.RowCount = 0
                Me.txtFromNode.Text = ""
                Me.txtFromNode.Tag = Nothing
                Me.txtToNode.Text = ""
                Me.txtToNode.Tag = Nothing
                Me.txtSellaTiaID.Text = ""
                Me.txtStartLevel.Text = ""
                Me.txtStopLevel.Text = ""
                Me.txtQconst.Text = ""
                Me.txt_dHQ.Text = ""
                Me.txtSewer.Text = ""
                Me.txtNote.Text = ""
                sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)
                sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)
                sellaTiaObvebexMain.ClearComboBox(Me.cbState)
                sellaTiaObvebexMain.ClearComboBox(Me.cbCalcType)
            End If

            Me.SetQueryState(Me._mIsQuery)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:toolQuery_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds _mQuery from the fields filled in query mode, joining each non-empty condition with "
    ''' and " and blanking each field once read. Text fields become like conditions with quotes
    ''' doubled. Numeric fields must start with =, &gt; or &lt; and be at least two characters long;
    ''' for example, "&gt;2.5" in the start level becomes zap_hladina&gt;2.5. Combos add their raw
    ''' SelectedValue.
    ''' </summary>
    Private Sub toolSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolSelect.Click
        Try
            Me._mQuery = ""
            Dim arr_numeric_operators As String() = {"=", ">", "<"}

            'jedná se o dotaz z QBE hodnoty v gridu sú lokální
            If Me.txtSellaTiaID.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("UNEDID like '{0}'", Me.txtSellaTiaID.Text.Replace("'", "''"))
            End If
            Me.txtSellaTiaID.Text = ""

            If Me.txtFromNode.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                ' Node conditions also require the connection to point at the k_uzel table, not
                ' only a matching id.
                Me._mQuery += String.Format("FROM_FEATURE='k_uzel' and FROM_FEATURE_ID like '{0}'", Me.txtFromNode.Text.Replace("'", "''"))
            End If
            Me.txtFromNode.Text = ""

            If Me.txtToNode.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("TO_FEATURE='k_uzel' and TO_FEATURE_ID like '{0}'", Me.txtToNode.Text.Replace("'", "''"))
            End If
            Me.txtToNode.Text = ""

            ' A lone operator such as "=" fails the length check and adds no condition; text after
            ' the operator is appended as typed.
            If Me.txtStartLevel.Text.Length > 1 AndAlso arr_numeric_operators.Contains(Me.txtStartLevel.Text.Substring(0, 1)) = True Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("zap_hladina{0}", Me.txtStartLevel.Text)
            End If
            Me.txtStartLevel.Text = ""

            If Me.txtStopLevel.Text.Length > 1 AndAlso arr_numeric_operators.Contains(Me.txtStopLevel.Text.Substring(0, 1)) = True Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("vyp_hladina{0}", Me.txtStopLevel.Text)
            End If
            Me.txtStopLevel.Text = ""

            If Me.txtQconst.Text.Length > 1 AndAlso arr_numeric_operators.Contains(Me.txtQconst.Text.Substring(0, 1)) = True Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("q_konst{0}", Me.txtQconst.Text)
            End If
            Me.txtQconst.Text = ""

            If Me.txt_dHQ.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("c_qh_nazev like '{0}'", Me.txt_dHQ.Text.Replace("'", "''"))
            End If
            Me.txt_dHQ.Text = ""

            If Me.txtSewer.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("c_stoka like '{0}'", Me.txtSewer.Text.Replace("'", "''"))
            End If
            Me.txtSewer.Text = ""

            If Me.txtNote.Text.Length > 0 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("poznamka like '{0}'", Me.txtNote.Text.Replace("'", "''"))
            End If
            Me.txtNote.Text = ""

            If Me.cbSubType.SelectedIndex > -1 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("SUB_TYPE={0}", Me.cbSubType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)

            If Me.cbSystem.SelectedIndex > -1 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("c_system_odvodneni={0}", Me.cbSystem.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)

            If Me.cbState.SelectedIndex > -1 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("c_stav={0}", Me.cbState.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbState)

            If Me.cbCalcType.SelectedIndex > -1 Then
                If Me._mQuery.Length > 0 Then Me._mQuery += " and "
                Me._mQuery += String.Format("c_vypocet_typ={0}", Me.cbCalcType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(Me.cbCalcType)

            ' The fill has to come before SetQueryState(False), because that call wipes _mQuery
            ' and the grid would then list every pump.
            Me.FillGridByTableData()

            Me.SetQueryState(False)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:toolSelect_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid with just the pump named sellatia_id before the form is shown. The Load
    ''' handler then skips its own fill, and Load or ShowFeature clears the one-off filter
    ''' afterwards. The query state is reset first because it wipes _mQuery. A Nothing id is left
    ''' unescaped and formats as an empty literal.
    ''' </summary>
    Public Sub AccelerateDialogueLoad(ByVal sellatia_id As String)
        ' Checking Visible keeps a later call on a shown form from changing its query mode; the
        ' query is set only after this reset, which would otherwise wipe it.
        If Me.Visible = False Then
            Me.SetQueryState(False)
        End If
        Me._mAcceleratedLoad = True
        Me._mQuery = String.Format("UNEDID = '{0}'", If(sellatia_id Is Nothing, sellatia_id, sellatia_id.Replace("'", "''")))
        Me.FillGridByTableData(False)
    End Sub

    ''' <summary>
    ''' Scrolls to, focuses and loads the grid row whose UNEDID equals sellatia_id, comparing
    ''' ordinally. Exactly one match is required; none or duplicates change nothing except the reset
    ''' of the fast-load state below.
    ''' </summary>
    Public Sub ShowFeature(ByVal sellatia_id As String)
        Dim selected_rows As IEnumerable(Of Object) = From r In Me.DataGrid.Rows
                                                      Where String.Equals(CType(r, DataGridViewRow).Cells("UNEDID").Value.ToString, sellatia_id)
                                                      Select r

        If selected_rows.Count = 1 Then
            Dim row_index As Integer = CType(selected_rows.ElementAtOrDefault(0), DataGridViewRow).Index
            Me.DataGrid.FirstDisplayedScrollingRowIndex = row_index
            ' _mFirstVisibleColumnIndex is 0 whenever rows exist, since FillGridByTableData sets
            ' it together with the columns.
            Me.DataGrid.FirstDisplayedCell = Me.DataGrid(Me._mFirstVisibleColumnIndex, row_index)
            Me.DataGrid.CurrentCell = Me.DataGrid(Me._mFirstVisibleColumnIndex, row_index)

            Me.GetDataObjektCS(row_index)
            Me.DataGrid.Focus()
        End If
        'reset the loading acceleration state
        If Me._mAcceleratedLoad = True Then
            Me._mQuery = String.Empty
            Me._mAcceleratedLoad = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads only when sellatia_id is the pump currently shown.
    ''' </summary>
    Public Sub RefreshFeatureData(ByVal sellatia_id As String)
        ' The comparison is ordinal and case sensitive, so an id that differs only in case does
        ' not trigger a reload.
        If String.Equals(Me._mSellaTiaID, sellatia_id) Then
            Me.ShowFeature(sellatia_id)
        End If
    End Sub

#Region "Acces to object data"

    ''' <summary>
    ''' Binds the four combos to their code tables, with hodnota as the stored code and nazev as the
    ''' displayed text. Items are cleared first because a combo with a DataSource cannot also hold
    ''' loose items. GetDataObjektCS, SetDataObjektCS and toolSelect all read and set these codes.
    ''' </summary>
    Private Sub PrepareDialogueBeforeDisplay()
        Try
            With Me.cbSubType
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_subtype").DataTable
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

            With Me.cbCalcType
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_vypocet_typ").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:PrepareDialogueBeforeDisplay", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from k_cerpadlo. It resets the loaded row and the stored filter, clears
    ''' all columns and rows, then selects features either by map selection or by ENABLED=True plus
    ''' _mQuery. Each match gets one row with a UNEDID text column and two code combo columns. The
    ''' first row is then loaded, which also highlights its pump.
    ''' </summary>
    Private Sub FillGridByTableData(Optional ByVal boolSelectedRecords As Boolean = False)
        Try
            'nastavit index vybraného prvku na -1
            Me._mRowIndex = -1
            'vyprázdnit proměnnou, která drží vyhledávací řetězec používaný pro naplnění gridu
            Me._mSqlDataGrid = String.Empty

            Dim dt_pits As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo")

            With Me.DataGrid
                'vyprázdnit kontrol
                .DataSource = Nothing
                .ColumnCount = 0
                .RowCount = 0

                'Logika naplnění grid
                If dt_pits.DataTable.Columns.Count > 0 Then
                    Dim sl_features As List(Of IFeature)
                    If boolSelectedRecords = True Then
                        Me._mSqlDataGrid = "SELECTED=True and ENABLED=True"
                    Else
                        Me._mSqlDataGrid = "ENABLED=True"
                        If Me._mQuery.Length > 0 Then Me._mSqlDataGrid += " and " & Me._mQuery
                    End If

                    'zde se naplní proměnná Me._mFirstVisibleColumnIndex která v první řadě figuruje pro nastavení viditelnosti
                    'náhledu v editovacím dialogu zde se tedy inicializuje
                    Me._mFirstVisibleColumnIndex = -1
                    sl_features = dt_pits.SelectFeatures(Me._mSqlDataGrid)

                    If Not sl_features Is Nothing AndAlso sl_features.Count > 0 Then
                        ' ColumnCount = 1 creates the single text column; the two combo columns
                        ' are added after it, so the grid always has exactly three columns when
                        ' rows exist.
                        .ColumnCount = 1
                        .RowCount = sl_features.Count

                        .Columns(0).Name = "UNEDID"
                        .Columns(0).HeaderText = dt_pits.DataTable.Columns.Item("UNEDID").Caption
                        .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

                        Dim dataGridCbSubTyp As DataGridViewComboBoxColumn = CreateColumnOfType_DataGridViewComboBoxColumn(dt_pits.DataTable.Columns.Item("SUB_TYPE"))
                        .Columns.Add(dataGridCbSubTyp)

                        Dim dataGridcSystemOdvodneni As DataGridViewComboBoxColumn = CreateColumnOfType_DataGridViewComboBoxColumn(dt_pits.DataTable.Columns.Item("c_system_odvodneni"))
                        .Columns.Add(dataGridcSystemOdvodneni)

                        'naplnit obsah cells
                        Me._mFirstVisibleColumnIndex = 0

                        Dim is_long As Boolean = False
                        ' Cell values must have the same type as the combo column's hodnota
                        ' values, or the combo cannot match them; the subtype table's type decides
                        ' Int64 or Int32 for both combo columns.
                        If sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_subtype").DataTable.Columns.Item("hodnota").DataType Is GetType(Long) Then
                            is_long = True
                        End If

                        For i As Integer = 0 To .RowCount - 1
                            .Rows(i).Cells("UNEDID").Value = sl_features.Item(i).DataRow("UNEDID")

                            If is_long = True Then
                                .Rows(i).Cells("SUB_TYPE").Value = Convert.ToInt64(sl_features.Item(i).DataRow("SUB_TYPE"))
                                .Rows(i).Cells("c_system_odvodneni").Value = Convert.ToInt64(sl_features.Item(i).DataRow("c_system_odvodneni"))
                            Else
                                .Rows(i).Cells("SUB_TYPE").Value = Convert.ToInt32(sl_features.Item(i).DataRow("SUB_TYPE"))
                                .Rows(i).Cells("c_system_odvodneni").Value = Convert.ToInt32(sl_features.Item(i).DataRow("c_system_odvodneni"))
                            End If
                        Next
                    End If

                    .ColumnHeadersVisible = True
                    .RowHeadersVisible = True
                End If

                ' Loading row 0 makes a fresh fill show its first pump; an empty result leaves the
                ' fields as they were.
                If .RowCount > 0 Then
                    Me.GetDataObjektCS(0)
                End If
            End With
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:FillGridByTableData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a non-sortable combo column named after the data column, with the caption as header
    ''' or the column name when the caption is empty. Only SUB_TYPE and c_system_odvodneni get a
    ''' code table as DataSource; any other name gets none.
    ''' </summary>
    Private Function CreateColumnOfType_DataGridViewComboBoxColumn(ByVal dc As System.Data.DataColumn) As DataGridViewComboBoxColumn
        Dim dataGridviewSubTypComboBox As New DataGridViewComboBoxColumn
        dataGridviewSubTypComboBox.Name = dc.ColumnName
        'nastavit hlavičku sloupce na caption sloupce
        If dc.Caption.Length > 0 Then
            dataGridviewSubTypComboBox.HeaderText = dc.Caption
        Else
            dataGridviewSubTypComboBox.HeaderText = dc.ColumnName
        End If
        dataGridviewSubTypComboBox.SortMode = DataGridViewColumnSortMode.NotSortable

        'naplnit buňky v tabulce kódovými tabulkami
        If String.Equals(dc.ColumnName, "SUB_TYPE") = True Then
            dataGridviewSubTypComboBox.DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_subtype").DataTable
        ElseIf String.Equals(dc.ColumnName, "c_system_odvodneni") = True Then
            dataGridviewSubTypComboBox.DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_system_odvodneni").DataTable
        End If

        dataGridviewSubTypComboBox.ValueMember = "hodnota"
        dataGridviewSubTypComboBox.DisplayMember = "nazev"

        dataGridviewSubTypComboBox.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        dataGridviewSubTypComboBox.FlatStyle = FlatStyle.Flat

        Return dataGridviewSubTypComboBox
    End Function

    ''' <summary>
    ''' Switches the form between editing and query mode and always clears _mQuery. In query mode
    ''' the node, curve and sewer boxes become typable so they can hold filter text, toolSelect
    ''' appears, and TableLayoutPanel1 is hidden; in edit mode these values come only from the
    ''' pickers.
    ''' </summary>
    Private Sub SetQueryState(ByVal boolQuery As Boolean)
        Me._mQuery = ""
        Me._mIsQuery = boolQuery
        Me.toolQuery.Checked = Me._mIsQuery
        Me.toolSelect.Visible = Me._mIsQuery

        Me.txtFromNode.Enabled = Me._mIsQuery
        Me.txtToNode.Enabled = Me._mIsQuery
        Me.txt_dHQ.Enabled = Me._mIsQuery
        Me.txtSewer.Enabled = Me._mIsQuery

        Me.TableLayoutPanel1.Visible = Not Me._mIsQuery
    End Sub

    ''' <summary>
    ''' Loads the pump on the given grid row into every field and highlights it on the map; negative
    ''' rows are ignored. Getters return Integer.MaxValue for a missing number, shown as an empty
    ''' box. Start and stop depths are levels minus the upstream node's invert level, both rounded
    ''' to 3 decimals; for example, a start level of 245.300 over an invert of 243.100 gives 2.2.
    ''' </summary>
    Private Sub GetDataObjektCS(ByVal row_index As Integer)
        If row_index < 0 Then Return

        Try
            Me._mRowIndex = row_index

            With Me.DataGrid
                If .Columns.Contains("UNEDID") Then

                    Me._mSellaTiaID = Me.DataGrid.Rows(row_index).Cells("UNEDID").Value.ToString
                    Dim pump As sellaTia.TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(Me._mSellaTiaID)
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_cerpadlo", pump.Index, True)

                    ' The upstream node's invert level is kept for the depth fields below; without
                    ' an upstream node it stays at Integer.MaxValue and the depths are left blank.
                    Dim up_node As sellaTia.TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(pump)
                    Dim up_invert_level As Double = Integer.MaxValue
                    If up_node Is Nothing = False Then
                        Me.txtFromNode.Text = up_node.sellaTiaID
                        Me.txtFromNode.Tag = up_node.sellaTiaID
                        up_invert_level = sellaTiaObvebexAttributes.GetNodeInvertLevel(up_node)
                    Else
                        Me.txtFromNode.Text = ""
                        Me.txtFromNode.Tag = Nothing
                    End If

                    ' The same variable is reused for the downstream node, whose level is not
                    ' needed.
                    up_node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(pump)
                    If up_node Is Nothing = False Then
                        Me.txtToNode.Text = up_node.sellaTiaID
                        Me.txtToNode.Tag = up_node.sellaTiaID
                    Else
                        Me.txtToNode.Text = ""
                        Me.txtToNode.Tag = Nothing
                    End If

                    Me.txtSellaTiaID.Text = pump.sellaTiaID
                    Dim ival As Integer = pump.SubType
                    ' Each combo is cleared before its value is set, so every pump starts from no
                    ' selection instead of the previous one.
                    sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)
                    Me.cbSubType.SelectedValue = ival

                    ival = sellaTiaObvebexAttributes.GetPumpNetType(pump)
                    sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)
                    If ival <> Integer.MaxValue Then
                        Me.cbSystem.SelectedValue = ival
                    Else
                        Me.cbSystem.SelectedValue = -1
                    End If

                    ival = sellaTiaObvebexAttributes.GetPumpState(pump)
                    sellaTiaObvebexMain.ClearComboBox(Me.cbState)
                    If ival <> Integer.MaxValue Then
                        Me.cbState.SelectedValue = ival
                    Else
                        Me.cbState.SelectedValue = -1
                    End If

                    'calculation type
                    ival = sellaTiaObvebexAttributes.GetPumpComputationType(pump)
                    sellaTiaObvebexMain.ClearComboBox(Me.cbCalcType)
                    If ival <> Integer.MaxValue Then
                        Me.cbCalcType.SelectedValue = ival

                        ' The curve editor button is offered only for calculation types 3 and 4,
                        ' matching the check in SetDataObjektCS.
                        If ival = 3 OrElse ival = 4 Then
                            Me.tool_dHQ.Visible = True
                        Else
                            Me.tool_dHQ.Visible = False
                        End If
                    Else
                        Me.cbCalcType.SelectedValue = -1
                        Me.tool_dHQ.Visible = False
                    End If

                    'start level
                    Dim dval As Double = sellaTiaObvebexAttributes.GetPumpStartLevel(pump)
                    If dval <> Integer.MaxValue Then
                        Me.txtStartLevel.Text = Math.Round(dval, 3).ToString

                        If up_invert_level <> Integer.MaxValue Then
                            Me.txtStartDepth.Text = Math.Round(dval - up_invert_level, 3).ToString
                        Else
                            Me.txtStartDepth.Text = String.Empty
                        End If
                    Else
                        Me.txtStartLevel.Text = String.Empty
                        Me.txtStartDepth.Text = String.Empty
                    End If

                    'stop level
                    dval = sellaTiaObvebexAttributes.GetPumpStopLevel(pump)
                    If dval <> Integer.MaxValue Then
                        Me.txtStopLevel.Text = Math.Round(dval, 3).ToString

                        If up_invert_level <> Integer.MaxValue Then
                            Me.txtStopDepth.Text = Math.Round(dval - up_invert_level, 3).ToString
                        Else
                            Me.txtStopDepth.Text = String.Empty
                        End If
                    Else
                        Me.txtStopLevel.Text = String.Empty
                        Me.txtStopDepth.Text = String.Empty
                    End If

                    'constant flow
                    dval = sellaTiaObvebexAttributes.GetPumpConstantFlow(pump)
                    If dval <> Integer.MaxValue Then
                        Me.txtQconst.Text = Math.Round(dval, 3).ToString
                    Else
                        Me.txtQconst.Text = String.Empty
                    End If

                    Me.txt_dHQ.Text = sellaTiaObvebexAttributes.GetPumpCurveName(pump)
                    Me.txtSewer.Text = sellaTiaObvebexAttributes.GetPipeSewerName(pump)
                    Me.txtNote.Text = sellaTiaObvebexAttributes.GetPipeNote(pump)
                End If
            End With
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:GetDataObjektCS", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields back to the loaded pump: connections, id, codes, levels, flow, curve,
    ''' sewer and note. Empty or unparsable numbers are stored as Integer.MaxValue, which
    ''' GetDataObjektCS shows as an empty box. Double.TryParse uses the current culture's decimal
    ''' separator. The Finally block always reloads the shown row and refreshes the long-profile
    ''' forms, even after the early exit or an error.
    ''' </summary>
    Private Sub SetDataObjektCS()
        Dim reload_grid As Boolean = False
        Try
            If Me._mSellaTiaID.Length < 1 Then
                Exit Sub
            End If

            Dim ival As Integer = -1
            Dim dval As Double = 0

            Dim edited_object As sellaTia.TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(Me._mSellaTiaID)
            Dim fc As sellaTia.TypeLib.IFeatureConnection

            'FromNode
            fc = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "")
            If Me.txtFromNode.Text.Length > 0 AndAlso Me.txtFromNode.Tag Is Nothing = False Then
                fc.FeatureTable = "k_uzel"
                fc.FeatureID = Me.txtFromNode.Tag.ToString
            End If
            edited_object.FromConnection = fc

            'ToNode
            fc = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "")
            If Me.txtToNode.Text.Length > 0 AndAlso Me.txtToNode.Tag Is Nothing = False Then
                fc.FeatureTable = "k_uzel"
                fc.FeatureID = Me.txtToNode.Tag.ToString
            End If
            edited_object.ToConnection = fc

            'unEDID - set new name
            Dim old_name As String = edited_object.sellaTiaID
            ' The id is read back from the feature after assignment, so later steps use whatever
            ' id the feature actually holds.
            edited_object.sellaTiaID = Me.txtSellaTiaID.Text
            Me._mSellaTiaID = edited_object.sellaTiaID

            If String.Equals(old_name, Me._mSellaTiaID) = False Then
                'detected change in sellaTia ID
                'nastavit nový název do zobrazovacího dialogu
                Me.txtSellaTiaID.Text = Me._mSellaTiaID
                'právě v konstruktoru může dojít k tomu, že se název nestihne načíst
                If Me.DataGrid.Rows.Count < 1 Then
                    reload_grid = True
                Else
                    Me.DataGrid.Rows(Me._mRowIndex).Cells("UNEDID").Value = Me._mSellaTiaID
                End If

                Me.DoRenamingInConnectedObjects(old_name, Me._mSellaTiaID)
            End If

            ival = -1
            If Not Me.cbSubType.SelectedItem Is Nothing AndAlso Me.cbSubType.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbSubType.SelectedItem, DataRowView).Row(Me.cbSubType.ValueMember).ToString, ival) = False Then
                    ival = -1
                End If
            End If
            ' Keep the grid cell the same Int32/Int64 type it was filled with, so the combo column
            ' can still match it to a code table row. This and the system column below write no
            ' cell while the grid is empty (_mRowIndex -1).
            If edited_object.SubType <> ival Then
                edited_object.SubType = ival
                If Me._mRowIndex > -1 AndAlso Me.DataGrid.Rows(Me._mRowIndex).Cells("SUB_TYPE").Value.GetType Is GetType(System.Int32) Then
                    Me.DataGrid.Rows(Me._mRowIndex).Cells("SUB_TYPE").Value = ival
                ElseIf Me._mRowIndex > -1 AndAlso Me.DataGrid.Rows(Me._mRowIndex).Cells("SUB_TYPE").Value.GetType Is GetType(System.Int64) Then
                    Me.DataGrid.Rows(Me._mRowIndex).Cells("SUB_TYPE").Value = CLng(ival)
                End If
            End If

            'system
            ival = -1
            If Not Me.cbSystem.SelectedItem Is Nothing AndAlso Me.cbSystem.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbSystem.SelectedItem, DataRowView).Row(Me.cbSystem.ValueMember).ToString, ival) = False Then
                    ival = -1
                End If
            End If
            sellaTiaObvebexAttributes.SetPumpNetType(edited_object, ival)
            If Me._mRowIndex > -1 AndAlso Me.DataGrid.Rows(Me._mRowIndex).Cells("c_system_odvodneni").Value.GetType Is GetType(System.Int32) Then
                Me.DataGrid.Rows(Me._mRowIndex).Cells("c_system_odvodneni").Value = ival
            ElseIf Me._mRowIndex > -1 AndAlso Me.DataGrid.Rows(Me._mRowIndex).Cells("c_system_odvodneni").Value.GetType Is GetType(System.Int64) Then
                Me.DataGrid.Rows(Me._mRowIndex).Cells("c_system_odvodneni").Value = CLng(ival)
            End If

            'state
            ival = -1
            If Not Me.cbState.SelectedItem Is Nothing AndAlso Me.cbState.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbState.SelectedItem, DataRowView).Row(Me.cbState.ValueMember).ToString, ival) = False Then
                    ival = -1
                End If
            End If
            ' State and calculation type have no grid column, so only the feature is updated.
            sellaTiaObvebexAttributes.SetPumpState(edited_object, ival)

            'computation type
            ival = -1
            If Not Me.cbCalcType.SelectedItem Is Nothing AndAlso Me.cbCalcType.ValueMember.Length > 0 Then
                If Integer.TryParse(CType(Me.cbCalcType.SelectedItem, DataRowView).Row(Me.cbCalcType.ValueMember).ToString, ival) = False Then
                    ival = -1
                End If
            End If
            sellaTiaObvebexAttributes.SetPumpComputationType(edited_object, ival)
            ' Shows the curve editor button for types 3 and 4, as GetDataObjektCS does on load.
            If ival = 3 OrElse ival = 4 Then
                Me.tool_dHQ.Visible = True
            Else
                Me.tool_dHQ.Visible = False
            End If

            'start level
            If Me.txtStartLevel.Text.Length > 0 AndAlso Double.TryParse(Me.txtStartLevel.Text, dval) = True Then
                sellaTiaObvebexAttributes.SetPumpStartLevel(edited_object, dval)
            Else
                sellaTiaObvebexAttributes.SetPumpStartLevel(edited_object, Integer.MaxValue)
            End If

            'stop level
            If Me.txtStopLevel.Text.Length > 0 AndAlso Double.TryParse(Me.txtStopLevel.Text, dval) = True Then
                sellaTiaObvebexAttributes.SetPumpStopLevel(edited_object, dval)
            Else
                sellaTiaObvebexAttributes.SetPumpStopLevel(edited_object, Integer.MaxValue)
            End If

            'constant flow
            If Me.txtQconst.Text.Length > 0 AndAlso Double.TryParse(Me.txtQconst.Text, dval) = True Then
                sellaTiaObvebexAttributes.SetPumpConstantFlow(edited_object, dval)
            Else
                sellaTiaObvebexAttributes.SetPumpConstantFlow(edited_object, Integer.MaxValue)
            End If

            'nastavit d(H-Q) název křivky
            sellaTiaObvebexAttributes.SetPumpCurveName(edited_object, Me.txt_dHQ.Text)

            sellaTiaObvebexAttributes.SetPipeSewerName(edited_object, Me.txtSewer.Text)

            sellaTiaObvebexAttributes.SetPipeNote(edited_object, Me.txtNote.Text)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexObjektCS:SetDataObjektCS", ex, "")
        Finally
            'přenačtení dat odpovídající řádku protože je zde velká pravděpodobnost změny názvu
            If reload_grid = True Then Me.AccelerateDialogueLoad(Me._mSellaTiaID)
            Me.ShowFeature(Me._mSellaTiaID)

            'přenačíst otevřená okna s dlouhým průsekem
            sellaTiaObvebexMain.RefreshAllLongProfForms()
        End Try
    End Sub

    Private Sub DoRenamingInConnectedObjects(ByVal old_name As String, ByVal new_name As String)
    End Sub

    ''' <summary>
    ''' Resolves each grid row's UNEDID to its k_cerpadlo feature, skipping ids that resolve to
    ''' Nothing. Returns Nothing rather than an empty list when the grid is empty or no id resolves,
    ''' and the count can be lower than the row count, which toolRename_Click checks.
    ''' </summary>
    Private Function GetListOfDisplayedFeatures() As List(Of IFeature)
        Dim features As List(Of IFeature) = Nothing

        'return list of displayed objects
        If Me.DataGrid.RowCount > 0 AndAlso Me.DataGrid.ColumnCount > 0 AndAlso Me.DataGrid.Columns.Contains("UNEDID") Then
            Dim sellatia_id As String = String.Empty
            Dim feature As IFeature = Nothing

            For i As Integer = 0 To Me.DataGrid.RowCount - 1
                sellatia_id = Me.DataGrid.Rows(i).Cells("UNEDID").Value.ToString
                feature = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").Feature(sellatia_id)

                If feature Is Nothing = False Then
                    If features Is Nothing Then
                        features = New List(Of IFeature)
                    End If
                    features.Add(feature)
                End If
            Next
        End If

        Return features
    End Function

#End Region

End Class
