Option Strict On
Option Explicit On
Imports sellaTia.TypeLib

Friend Class unEdFrmQuerySpace

	Dim hlp As System.Windows.Forms.HelpProvider

	Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Tato metoda je volána po InitializeComponent - nastavení nápovědy
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)

        'Add any initialization after the InitializeComponent() call.
        PrepareFormForDisplaying()
    End Sub

    Private Sub unEdFrmQuerySpace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Jazyková inicializace formuláře
        unEdLanguage.UpdateLanguageOfForm(Me, True)

    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try

            ' With no checked target or no source table, the click does nothing and shows no
            ' message.
            If lstTargetTable.CheckedItems.Count > 0 AndAlso cmbSourceTable.SelectedIndex > -1 Then
                Dim strSourceTable As String

                strSourceTable = cmbSourceTable.Items(cmbSourceTable.SelectedIndex).ToString

                Dim lstOfTargetTables As New List(Of String)
                Dim i As Integer

                For i = 0 To lstTargetTable.CheckedItems.Count - 1
                    lstOfTargetTables.Add(lstTargetTable.CheckedItems.Item(i).ToString)
                Next

                Cursor = Cursors.WaitCursor
                Dim result As Boolean = RunSpatialSelection(strSourceTable, lstOfTargetTables, cmbSpatialSelectionMethod.SelectedIndex, chkSelectedOnly.Checked)
                ' RunSpatialSelection catches its own exceptions, so this line is reached even
                ' when the selection fails.
                Cursor = Cursors.Default    'restore mouse rotation

                If result Then      'Pouze pokud byl výběr korektně proveden
                    Dim frmParent As unEdMDIForm
                    Dim frmTEdit As unEdFrmTableEdit

                    frmParent = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
                    frmParent.PublicRedrawAll(0, Nothing)	'Přegenerovat panel vybraných záznamů

                    If chkShowSelected.Checked Then
                        ' The index i also reads lstOfTargetTables, which was built from
                        ' CheckedItems in the same order and with the same count.
                        For i = 0 To lstTargetTable.CheckedItems.Count - 1
                            'Zobrazit okno prostorové databáze s daty sjednoceného výběru
                            frmTEdit = CType(frmParent.ShowFreeDockedForm("unEdFrmTableEdit"), unEdFrmTableEdit)

                            ' WhatToShow and TableName are set before ShowSelectedOnly is called.
                            frmTEdit.WhatToShow = enumShow.SelectedFeatures
                            frmTEdit.TableName = lstOfTargetTables.Item(i)
                            frmTEdit.ShowSelectedOnly()
                        Next
                    End If
                Else
                    ' This message also appears when the distance did not parse or an error was
                    ' logged inside RunSpatialSelection.
                    MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.no_record_selected"), unEdLanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmQuerySpace:cmdApply_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel   'Neprovádět žádné další operace
        Me.Close()
    End Sub

    Private Sub lstTargetTable_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstTargetTable.ItemCheck

    End Sub

    ''' <summary>
    ''' FillSourceTableList reads CheckedItems, so the source list is rebuilt after clicks and
    ''' selection changes that may alter the checks.
    ''' </summary>
    Private Sub lstTargetTable_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTargetTable.MouseClick
        FillSourceTableList()
    End Sub

    Private Sub lstTargetTable_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTargetTable.MouseDoubleClick
        FillSourceTableList()
    End Sub

	Private Sub lstTargetTable_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTargetTable.SelectedValueChanged
		FillSourceTableList()
    End Sub


    Private Sub PrepareFormForDisplaying()
        
        Try
            'Naplnit seznamy s tabulkami
            With lstTargetTable
                .Items.Clear()
                .Enabled = True
                For Each myEntry As KeyValuePair(Of String, clsFeatureTable) In unEdDeclare.objTables
                    ' This is the same FeatureType filter as FillSourceTableList, so both lists
                    ' draw from one set of tables.
                    If myEntry.Value.FeatureType <> enumFeatureType.ftNonSpatial Then
                        .Items.Add(myEntry.Key)
                    End If
                Next
            End With

            ' No targets are checked yet at this point, so every feature table is offered as a
            ' source.
            FillSourceTableList()

            'Naplnit kombo s nabídkou typů výběru
            With cmbSpatialSelectionMethod
                .Items.Clear()
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.method_intersects"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.method_is_within_distance"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.method_contains"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.method_is_within"))
                .SelectedIndex = 0
            End With

            'Naplnit kombo s nabídkou typů operací
            With cmbMethod
                .Items.Clear()
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_new"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_add"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_remove"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_select"))
                .SelectedIndex = 0
                .Enabled = False    'Zatím jenom "Nový"
            End With

        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmQuerySpace:PrepareFormForDisplaying", ex, "", "unEd")
        End Try

    End Sub

    ''' <summary>
    ''' Naplní seznam možných zdrojových tabulek.
    ''' </summary>
    ''' <remarks>Nesmí obsahovat ty tabulky, které byly již vybrány za cíl výběru</remarks>
    Private Sub FillSourceTableList()
        With cmbSourceTable
            .Items.Clear()
            .Enabled = True
            For Each myEntry As KeyValuePair(Of String, clsFeatureTable) In unEdDeclare.objTables
                ' A table checked as a target is never offered as the source.
                If myEntry.Value.FeatureType <> enumFeatureType.ftNonSpatial AndAlso Not lstTargetTable.CheckedItems.Contains(myEntry.Key) Then
                    .Items.Add(myEntry.Key)
                End If
            Next

            ' Each refill resets the source choice to the first entry. An empty list leaves
            ' SelectedIndex at -1, which cmdApply treats as nothing to do.
            If .Items.Count > 0 Then .SelectedIndex = 0
        End With
    End Sub


    ''' <summary>
    ''' Spouští databázové operace prostorového výběru. Po provedení výběru zatím nezobrazuje výsledek.
    ''' </summary>
    ''' <param name="strSourceTable">Jméno zdrojové tabulky obsahující podkladové prvky.</param>
    ''' <param name="lstOfTargetTables">Seznam tabulek cílových prvků, ve kterých se má vybrat, co vyhovuje.</param>
    ''' <param name="method_index">Index metody, podle které se bude vybírat. 0 = průnik, 1 = vzdálenost, 2 = obsahuje, 3 = uvnitř</param>
    ''' <param name="selected_only">Pokud je True, provádí SELECT pouze nad vybranými prvky.</param>
    ''' <returns></returns>
    ''' <remarks>Bere v úvahu, že metody mohou být v budoucnu rozšiřovány jak o další typy (kromě průniku a vzdálenosti), tak i o další parametry metod (vzdálenosti a způsoby jejich určení), proto musí zůstat koncipováno takto obecně.</remarks>
    Private Function RunSpatialSelection(ByVal strSourceTable As String, ByVal lstOfTargetTables As List(Of String), ByVal method_index As Integer, ByVal selected_only As Boolean) As Boolean
        Dim blnResult As Boolean = False
        Try

            Dim i As Integer
            ' Any one target table that succeeds makes the whole run True. The result therefore
            ' only means that no table succeeded, not that all of them did.
            For i = 0 To lstOfTargetTables.Count - 1

                ' The case numbers follow the order of the items added to
                ' cmbSpatialSelectionMethod in PrepareFormForDisplaying. Reordering either place
                ' changes which test runs.
                Select Case method_index

                    Case 0 'průniku
                        If unEdSpatialSelection.SpatialSelection_Intersection(strSourceTable, lstOfTargetTables(i), selected_only, True) Then
                            blnResult = True
                        End If

                    ' The distance prompt opens once for each target table, with 11.5 filled in.
                    ' If the text does not parse as a Double, that table is skipped and cannot
                    ' count toward the result.
                    Case 1 'vzdálenosti
                        Dim my_double As Double = 11.5

                        If Double.TryParse(InputBox(unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.enter_distance"), unEdLanguage.UpdateLanguageOfItem("unEdFrmQuerySpace.for_query_is_within_distance"), my_double.ToString), my_double) Then

                            If unEdSpatialSelection.SpatialSelection_IsWithinDistance(strSourceTable, lstOfTargetTables(i), selected_only, my_double, True) Then
                                blnResult = True
                            End If
                        End If

                    Case 2 'obsahuje
                        If unEdSpatialSelection.SpatialSelection_Contains(strSourceTable, lstOfTargetTables(i), selected_only, True) Then
                            blnResult = True
                        End If

                    Case 3 'uvnitř

                        If unEdSpatialSelection.SpatialSelection_IsWithin(strSourceTable, lstOfTargetTables(i), selected_only, True) Then
                            blnResult = True
                        End If

                End Select

            Next i

        Catch ex As Exception
            ' An exception stops the remaining tables. The function returns whatever was achieved
            ' before that point.
            unEdMain.GlobalWriteError("unEdFrmQuerySpace:RunSpatialSelection", ex, "", "unEd")
        End Try

        Return blnResult
    End Function

End Class
