Imports sellaTia.TypeLib
Imports System.Data.OleDb

Public Class unEdFrmAttribSynch

#Region "Declaration of new form components"
    Private hlp As HelpProvider
    ''' <summary>
    ''' This is the connection to the external dataset. It is replaced on every table load and
    ''' released when the form closes.
    ''' </summary>
    Private dbCon As OleDbConnection = Nothing
    ''' <summary>
    ''' This list is kept aligned with the items of cmbTargetColumn, one type per listed column.
    ''' Only the fill calls made for the target table (boolFillDataType = True) clear or extend it.
    ''' </summary>
    Private ListOfTargetColumnTypes As New List(Of System.Type)
    ''' <summary>
    ''' lstSourceColumn, lstTargetColumn and lstIsColumnString are parallel lists, where one index
    ''' is one copied column pair. They must always be added to and cleared together.
    ''' </summary>
    Private lstTargetColumn As New List(Of String)
    Private lstSourceColumn As New List(Of String)
    Private lstIsColumnString As New List(Of Boolean)
#End Region

#Region "Form initialization functions"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'HELP - HelpProvider
        unEdMain.SetHelpNavigatorAttributes(Me.hlp, Me)

    End Sub

    Private Sub unEdFrmAttribSynch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Form initialization
        unEdLanguage.UpdateLanguageOfForm(Me, True)

    End Sub

    Private Sub unEdFrmAttribSynch_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' A State other than 0 (Closed) means the connection may still be open, so it is closed
        ' before being disposed.
        If Me.dbCon IsNot Nothing Then
            If Me.dbCon.State <> 0 Then Me.dbCon.Close()
            Me.dbCon.Dispose()
        End If

    End Sub
#End Region

#Region "Button event functions"
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        Try

            ' Progress and status are shown on the main MDI form, which is also passed to the
            ' synchronization routines.
            Dim form As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            form.status.Text = unEdLanguage.UpdateLanguageOfItem("status.progress_attributes_synchronization")
            form.StatusStrip.Refresh()
            form.progress.Visible = True
            form.progress.Value = 0

            'MDI form status and form cursor are set
            Me.Cursor = Cursors.WaitCursor

            If Me.dbCon IsNot Nothing Then
                If Me.dbCon.State = ConnectionState.Open Then
                    ' A key column pair and at least one copy pair are both required. If any check
                    ' fails, nothing is synchronized, but the status, progress bar and data list
                    ' below are still reset.
                    If Me.txtSourceColumn.Text.Length > 0 And Me.txtTargetColumn.Text.Length > 0 Then
                        If Me.lstSourceColumn.Count > 0 And Me.lstTargetColumn.Count > 0 Then

                            'Update is run
                            Dim strSourceFeatureName As String = CStr(Me.cmbSourceTable.SelectedItem)
                            Dim strTargetFeatureName As String = CStr(Me.cmbTargetTable.SelectedItem)

                            ' Index 0 means the current project is the source, so dbCon points at
                            ' the target dataset. Otherwise dbCon points at the source dataset.
                            ' The two routines take the connection at different argument
                            ' positions.
                            If Me.cbSourceDataSet.SelectedIndex = 0 Then
                                unEdFeatures.SynchronizeAttributesOfExternalDataSource(strSourceFeatureName, Me.dbCon, _
                                                                                        strTargetFeatureName, _
                                                                                        Me.txtSourceColumn.Text, _
                                                                                        Me.txtTargetColumn.Text, _
                                                                                        CBool(Me.txtTargetColumn.Tag), _
                                                                                        Me.chbSelectedSourceDataOnly.Checked, Me.lstSourceColumn, Me.lstTargetColumn, _
                                                                                        lstIsColumnString, form)
                            Else
                                unEdFeatures.SynchronizeAttributesOfLocalDataSource(Me.dbCon, _
                                                                                    strSourceFeatureName, _
                                                                                    strTargetFeatureName, _
                                                                                    Me.txtSourceColumn.Text, _
                                                                                    Me.txtTargetColumn.Text, _
                                                                                    CBool(Me.txtTargetColumn.Tag), _
                                                                                    Me.chbSelectedSourceDataOnly.Checked, Me.lstSourceColumn, Me.lstTargetColumn, _
                                                                                    lstIsColumnString, form)
                            End If

                        End If
                    End If
                End If
            End If

            'Editable data are updated in the MDI form
            form.RefreshListOfData()

            form.status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
            form.progress.Visible = False
            form.progress.Value = 0

            'MDI form cursor is set
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmAttribSynch:cmdApply_Click", ex, "", "unEd")

            'MDI form status, progress and editable data are reset
            Dim mdiForm As unEdMDIForm = TryCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            If mdiForm IsNot Nothing Then
                mdiForm.status.Text = unEdLanguage.UpdateLanguageOfItem("status.ready")
                mdiForm.progress.Visible = False
                mdiForm.progress.Value = 0
                Try
                    mdiForm.RefreshListOfData()
                Catch exRefresh As Exception
                    unEdMain.GlobalWriteError("unEdFrmAttribSynch:cmdApply_Click", exRefresh, "", "unEd")
                End Try
            End If

            'MDI form cursor is set
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub bFillTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bFillTables.Click

        If Me.FillTableComboBoxes() = True Then

            ' The dataset page is locked once tables are loaded, so the chosen sides and dbCon
            ' cannot change underneath the later pages. Apply stays disabled until the attributes
            ' page is reached.
            Me.tpDataSet.Enabled = False
            Me.tpTables.Enabled = True
            Me.tpAttributes.Enabled = False
            Me.cmdApply.Enabled = False
            Me.tcTab.SelectedTab = Me.tpTables

        End If

    End Sub

    Private Sub bGotoAttrib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bGotoAttrib.Click

        ' Both a source table and a target table must be selected before the attributes page is
        ' opened.
        If Me.cmbSourceTable.SelectedIndex > -1 And Me.cmbTargetTable.SelectedIndex > -1 Then

            Me.tpDataSet.Enabled = False
            Me.tpTables.Enabled = False
            Me.tpAttributes.Enabled = True
            Me.cmdApply.Enabled = True
            Me.tcTab.SelectedTab = Me.tpAttributes

        End If

    End Sub

    Private Sub btnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransfer.Click

        Dim strDataFlowDef As String = Me.cmbSourceColumn.SelectedItem.ToString & " => " & Me.cmbTargetColumn.SelectedItem.ToString()

        Me.lstDataFlowDef.Items.Add(strDataFlowDef)
        Me.lstTargetColumn.Add(Me.cmbTargetColumn.SelectedItem.ToString())
        Me.lstSourceColumn.Add(Me.cmbSourceColumn.SelectedItem.ToString())
        ' This index into ListOfTargetColumnTypes works only because that list holds one type per
        ' item of cmbTargetColumn, in the same order. Each press appends one entry to each of the
        ' three lists, so the same index always describes one column pair. Adding the same pair
        ' twice stores it twice, since nothing checks for duplicates.
        Me.lstIsColumnString.Add(Me.ListOfTargetColumnTypes(Me.cmbTargetColumn.SelectedIndex) Is _
                                GetType(System.String))

    End Sub

    Private Sub bEqual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bEqual.Click

        Me.txtSourceColumn.Text = Me.cmbSourceColumn.SelectedItem.ToString()
        Me.txtTargetColumn.Text = Me.cmbTargetColumn.SelectedItem.ToString()
        ' The Tag holds a Boolean telling whether the key target column is a string, and CBool
        ' reads it back when Apply runs. The key text boxes are disabled, so this handler is the
        ' only place that fills them. A non-empty key therefore always comes with a Tag set here.
        Me.txtTargetColumn.Tag = Me.ListOfTargetColumnTypes(Me.cmbTargetColumn.SelectedIndex) Is GetType(System.String)

    End Sub

#End Region

#Region "Component event functions"
    Private Sub cbSourceDataSet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSourceDataSet.SelectedIndexChanged

        'Target combobox is set
        If Me.cbSourceDataSet.SelectedIndex = 0 Then
            ' The two dataset comboboxes always select opposite items, so one side is the project
            ' and the other is external. Setting the other combobox raises its handler, which sets
            ' this one to the value it already has. That raises no further event, so the exchange
            ' stops there.
            Me.cbTargetDataSet.SelectedIndex = 1
        ElseIf Me.cbSourceDataSet.SelectedIndex = 1 Then
            Me.cbTargetDataSet.SelectedIndex = 0
        End If

        'Form components visibility is set
        Me.SetComponentVisibilityAfterComboBoxSelectedIndexChanged()

    End Sub

    Private Sub cbTargetDataSet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTargetDataSet.SelectedIndexChanged

        'Source combobox is set
        If Me.cbTargetDataSet.SelectedIndex = 0 Then
            Me.cbSourceDataSet.SelectedIndex = 1
        ElseIf Me.cbTargetDataSet.SelectedIndex = 1 Then
            Me.cbSourceDataSet.SelectedIndex = 0
        End If

        'Form components visibility is set
        Me.SetComponentVisibilityAfterComboBoxSelectedIndexChanged()

    End Sub

    Private Sub toolOpenSourceDataSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenSourceDataSet.Click

        Dim lstString As List(Of String) = Nothing

        lstString = unEdSystemDialogues.ShowOpenFileDialogue(OpenFileDialogType.OpenVectorDataset, _
                                                             unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.open_source_dataset"), _
                                                             False, True, "")

        If Not lstString Is Nothing Then
            ' Only a single selected file is taken. With zero or several files selected, the path
            ' is left unchanged.
            If lstString.Count = 1 Then Me.txtSourceDataSet.Text = lstString(0)
        End If

    End Sub

    Private Sub toolOpenTargetDataSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenTargetDataSet.Click

        Dim lstString As List(Of String) = Nothing

        lstString = unEdSystemDialogues.ShowOpenFileDialogue(OpenFileDialogType.OpenVectorDataset, _
                                                             unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.open_target_dataset"), _
                                                              False, True, "")

        If Not lstString Is Nothing Then
            If lstString.Count = 1 Then Me.txtTargetDataSet.Text = lstString(0)
        End If

    End Sub

    Private Sub cmbSourceTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSourceTable.SelectedIndexChanged

        'Combobox with columns of source table is filled
        If Me.cbSourceDataSet.SelectedIndex = 0 Then
            ' The third argument is False because only target columns need their types recorded.
            Me.FillComboBoxByColumnsOfProjectTable(Me.cmbSourceColumn, _
                                                    Me.cmbSourceTable.Items(Me.cmbSourceTable.SelectedIndex).ToString(), False)
        Else
            Me.FillComboBoxByColumnsOfExternalTable(Me.cmbSourceColumn, _
                                                    Me.cmbSourceTable.Items(Me.cmbSourceTable.SelectedIndex).ToString(), False)
        End If


        'Attributes synchronization lists are reset
        lstSourceColumn.Clear()
        lstTargetColumn.Clear()
        lstIsColumnString.Clear()

        'Contents of list is removed
        Me.lstDataFlowDef.Items.Clear()

    End Sub

    Private Sub cmbTargetTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTargetTable.SelectedIndexChanged

        'Combobox with columns of target table is filled
        If Me.cbTargetDataSet.SelectedIndex = 0 Then
            Me.FillComboBoxByColumnsOfProjectTable(Me.cmbTargetColumn, _
                                                    Me.cmbTargetTable.Items(Me.cmbTargetTable.SelectedIndex).ToString(), True)
        Else
            Me.FillComboBoxByColumnsOfExternalTable(Me.cmbTargetColumn, _
                                                    Me.cmbTargetTable.Items(Me.cmbTargetTable.SelectedIndex).ToString(), True)
        End If


        'Attributes synchronization lists are reset
        lstSourceColumn.Clear()
        lstTargetColumn.Clear()
        lstIsColumnString.Clear()

        'Contents of list is removed
        Me.lstDataFlowDef.Items.Clear()

    End Sub

#End Region

#Region "TabControl event functions"
    Private Sub tcTab_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tcTab.Selecting

        ' A disabled TabPage can still be selected by clicking its header. Cancelling here keeps
        ' the user on the pages the workflow has enabled.
        If e.TabPage.Enabled = False Then e.Cancel = True

    End Sub

#End Region

#Region "Form support functions"
    ''' <summary>
    ''' Prepares components on the form to display it
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function PrepareDialogueForDisplaying() As Boolean

        Try

            'Content of comboboxes is cleared and content of comboboxes is set
            With Me.cbSourceDataSet.Items
                .Clear()
                ' Item order matters: index 0 is the current project and index 1 is the other
                ' source. Every SelectedIndex test in this form depends on that order.
                .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.dataset_current_project"))
                .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.dataset_other_source"))
            End With
            With Me.cbTargetDataSet.Items
                .Clear()
                .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.dataset_current_project"))
                .Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmAttribSynch.dataset_other_source"))
            End With

            'First item of combobox is selected and form components visibility is set
            Me.cbSourceDataSet.SelectedIndex = 0

            'Tabs are set
            Me.tpDataSet.Enabled = True
            Me.tpTables.Enabled = False
            Me.tpAttributes.Enabled = False

            'Apply button is set
            Me.cmdApply.Enabled = False

            'Focus is set
            Me.tcTab.SelectedTab = Me.tpDataSet

            Return True

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmAttribSynch:PrepareDialogueForDisplaying", ex, "", "unEd")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Sets visibility of components after SelectedIndex of source dataset comboBox changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetComponentVisibilityAfterComboBoxSelectedIndexChanged()

        ' Only the external side shows a path box and an open button.
        If Me.cbSourceDataSet.SelectedIndex = 0 Then
            Me.txtSourceDataSet.Visible = False
            Me.toolSourceDataSet.Visible = False
            Me.txtTargetDataSet.Visible = True
            Me.toolTargetDataSet.Visible = True
        Else
            Me.txtSourceDataSet.Visible = True
            Me.toolSourceDataSet.Visible = True
            Me.txtTargetDataSet.Visible = False
            Me.toolTargetDataSet.Visible = False
        End If

        'Content of comboboxes is cleared
        Me.cmbSourceTable.Items.Clear()
        ' Both table lists are emptied, so the tables must be loaded again after the sides are
        ' swapped.
        Me.cmbTargetTable.Items.Clear()

    End Sub

    ''' <summary>
    ''' Fills ComboBoxes cmbSourceTable and cmbTargetTable
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function FillTableComboBoxes() As Boolean

        Try

            'Content of comboboxes is cleared
            Me.cmbSourceTable.Items.Clear()
            Me.cmbTargetTable.Items.Clear()

            Dim cbHome As ComboBox = Nothing
            If Me.cbSourceDataSet.SelectedIndex = 0 Then
                'If current project is source dataset, then combobox of source tables is home of combobox
                cbHome = Me.cmbSourceTable
            Else
                'If current project is target dataset, then combobox of target tables is home of combobox
                cbHome = Me.cmbTargetTable
            End If

            Dim strPath As String
            With cbHome.Items
                .Clear()

                'Content of combobox is filled
                For Each objItem In unEdDeclare.objTables
                    ' Tables with no feature type, table structures and select views are skipped.
                    ' Of the rest, only tables for which IsSystemFeatureTable returns True are
                    ' listed.
                    If objItem.Value.FeatureType <> enumFeatureType.ftNonSpatial Then

                        'Tables-Structure and View-Select are hidden
                        If objItem.Value.FeatureType <> enumFeatureType.ftNonSpatial Then

                            'A system table is searched
                            If unEdFeatures.IsSystemFeatureTable(objItem.Key) = True Then .Add(objItem.Key)

                        End If

                    End If
                Next

                ' Selecting the first table raises SelectedIndexChanged, which fills the matching
                ' column combobox.
                If .Count > 0 Then cbHome.SelectedIndex = 0
            End With

            'Path to dataset of a feature table is set
            If Me.cbSourceDataSet.SelectedIndex = 0 Then
                cbHome = Me.cmbTargetTable
                strPath = Me.txtTargetDataSet.Text
            Else
                cbHome = Me.cmbSourceTable
                strPath = Me.txtSourceDataSet.Text
            End If

            'Eventually existing connection to external database is closed
            If Me.dbCon IsNot Nothing Then
                ' The previous connection is closed before it is replaced, so pressing the load
                ' button again does not leave it open.
                Me.dbCon.Close()
                Me.dbCon.Dispose()
            End If

            'Connection to the external DataSet is opened
            Me.dbCon = unEdDataADO.GetOleDBConnection(strPath, False)

            'If the external dataset exists, tables are loaded
            If strPath.Length > 0 Then
                ' External tables are listed only when the path names an existing file. Otherwise
                ' the external table list stays empty, so bGotoAttrib will not advance, even
                ' though this function still returns True.
                If My.Computer.FileSystem.FileExists(strPath) = True Then
                    'List of tables of the external dataset is filled to the combobox
                    Me.FillComboBoxByTablesOfExternalSource(cbHome)
                End If
            End If

            Return True

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmAttribSynch:FillTableComboBoxes", ex, "", "unEd")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' FillComboBoxByTablesOfExternalSource
    ''' </summary>
    ''' <param name="cbHome">Instance of ComboBox control</param>
    ''' <remarks></remarks>
    Private Sub FillComboBoxByTablesOfExternalSource(ByVal cbHome As ComboBox)

        If Me.dbCon IsNot Nothing Then
            ' When there is no open connection, the combobox is left as it is.
            If Me.dbCon.State = ConnectionState.Open Then

                'List of user tables of the external database is build
                Dim lstTables As List(Of String) = unEdDataADO.GetListOfUserTables(Me.dbCon)

                With cbHome.Items
                    'Content of combobox is cleared
                    .Clear()

                    'List of user tables is added to the combobox
                    For Intx As Integer = 0 To lstTables.Count - 1
                        .Add(lstTables(Intx))
                    Next

                    'First table is selected
                    If .Count > 0 Then cbHome.SelectedIndex = 0

                End With

            End If
        End If

    End Sub

    ''' <summary>
    ''' FillComboBoxByColumnsOfProjectTable
    ''' </summary>
    ''' <param name="cbHome">Instance of ComboBox control</param>
    ''' <param name="strTableName">Name of table of the current project</param>
    ''' <param name="boolFillDataType">If true, ListOfTargetColumnTypes will be filled by system types.</param>
    ''' <remarks></remarks>
    Private Sub FillComboBoxByColumnsOfProjectTable(ByVal cbHome As ComboBox, ByVal strTableName As String, _
                                                    Optional ByVal boolFillDataType As Boolean = False)

        'Columns combobox is emptied
        cbHome.Items.Clear()
        ' Only target fills reset the type list, because the type list mirrors the target column
        ' combobox.
        If boolFillDataType = True Then Me.ListOfTargetColumnTypes.Clear()

        'Column name is loaded from the selected current table
        If unEdDeclare.objTables.ContainsKey(strTableName) = True Then
            If unEdDeclare.objTables.Item(strTableName).DataTable IsNot Nothing Then

                'List of columns of the feature table is loaded to combobox
                With cbHome.Items
                    Dim colColumns As DataColumnCollection = unEdDeclare.objTables.Item(strTableName).DataTable.Columns

                    Dim boolAdd As Boolean = True

                    For Inty As Integer = 0 To colColumns.Count - 1

                        'True table columns are added - byte array columns and autoincrement columns are excluded
                        boolAdd = True
                        ' Byte array and autoincrement columns are skipped. Their types are
                        ' skipped with them, so ListOfTargetColumnTypes stays index-aligned with
                        ' the combobox.
                        If String.Equals(colColumns.Item(Inty).DataType.FullName, "System.Byte[]") = True Then boolAdd = False
                        If colColumns.Item(Inty).AutoIncrement = True Then boolAdd = False
                        If boolAdd = True Then
                            .Add(colColumns.Item(Inty).ColumnName)

                            'System type is loaded too
                            If boolFillDataType = True Then Me.ListOfTargetColumnTypes.Add(colColumns.Item(Inty).DataType)
                        End If

                    Next

                    'If length of combobox is bigger than 0, index will be changed and event will be run.
                    If .Count > 0 Then cbHome.SelectedIndex = 0

                End With

            End If
        End If

    End Sub

    ''' <summary>
    ''' FillComboBoxByColumnsOfExternalTable
    ''' </summary>
    ''' <param name="cbHome">Instance of ComboBox control</param>
    ''' <param name="strTableName">Name of table in external dataset</param>
    ''' <param name="boolFillDataType">If true, ListOfTargetColumnTypes will be filled by system types.</param>
    ''' <remarks></remarks>
    Private Sub FillComboBoxByColumnsOfExternalTable(ByVal cbHome As ComboBox, ByVal strTableName As String, _
                                                      Optional ByVal boolFillDataType As Boolean = False)

        'Components are cleared
        cbHome.Items.Clear()
        If boolFillDataType = True Then Me.ListOfTargetColumnTypes.Clear()

        If Me.dbCon IsNot Nothing Then
            If Me.dbCon.State = ConnectionState.Open Then

                'Lists of column names and types are filled
                Dim lstColumnNames As List(Of String) = Nothing
                Dim lstColumnTypes As List(Of OleDbType) = Nothing

                unEdDataADO.FillListsOfColumnNamesAndTypes(Me.dbCon, strTableName, lstColumnNames, lstColumnTypes)

                'List of columns of the feature table is loaded to combobox
                With cbHome.Items

                    Dim boolAdd As Boolean = True
                    For Inty As Integer = 0 To lstColumnNames.Count - 1

                        'True table columns are added - binary columns are excluded
                        boolAdd = True
                        ' Only LongVarBinary columns are excluded. The type is added in the same
                        ' branch as the name, which keeps the type list aligned with the combobox
                        ' items.
                        If lstColumnTypes(Inty) = OleDbType.LongVarBinary Then boolAdd = False
                        If boolAdd = True Then

                            .Add(lstColumnNames.Item(Inty))

                            'System type is loaded too
                            If boolFillDataType = True Then
                                ' The string tests in btnTransfer_Click and bEqual_Click compare
                                ' this converted type against System.String.
                                Me.ListOfTargetColumnTypes.Add(unEdDataADO.GetSystemTypeFromOleDbType(lstColumnTypes(Inty)))
                            End If

                        End If

                    Next

                    'If length of combobox is bigger than 0, index will be changed and event will be run.
                    If .Count > 0 Then cbHome.SelectedIndex = 0

                End With

            End If
        End If

    End Sub

#End Region

End Class
