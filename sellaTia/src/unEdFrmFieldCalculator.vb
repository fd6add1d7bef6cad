Imports sellaTia.TypeLib

''' <summary>
''' Fills one column of a table with the value of an expression over the row's other columns
''' ([column] tokens) and the feature's geometry functions, evaluated by unEdParser.
''' </summary>
Friend Class unEdFrmFieldCalculator

    Private hlp As HelpProvider

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmFieldCalculator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)
    End Sub

    ''' <summary>
    ''' Fills the lists before the form is shown. From the table window (False) the caller chooses
    ''' the table and the column, and they cannot be changed. False is returned when there is no
    ''' table.
    ''' </summary>
    Public Function SetAndPrepareDialogForDisplaying(ByVal boolEnableTableChange As Boolean) As Boolean
        Try
            cmbDestTable.Items.Clear()
            For Each kvpTable As KeyValuePair(Of String, clsFeatureTable) In objTables
                If kvpTable.Value.DataTable IsNot Nothing Then cmbDestTable.Items.Add(kvpTable.Key)
            Next
            cmbDestTable.Enabled = boolEnableTableChange
            cmbDestColumn.Enabled = boolEnableTableChange

            With lstFunction.Items
                .Clear()
                ' The geometry functions that unEdParser replaces by the feature's values.
                .AddRange(New Object() {"CoorX()", "CoorY()", "CoorZ()", "CoorXStart()", "CoorYStart()", "CoorZStart()", _
                                        "CoorXEnd()", "CoorYEnd()", "CoorZEnd()", "CentroidX()", "CentroidY()", _
                                        "DistanceFromFeature()", "DistanceToFeature()", "Length()", "SlopeAvrg()", _
                                        "Perimeter()", "Area()", "STYLE.TEXT()"})
            End With

            If cmbDestTable.Items.Count > 0 Then
                cmbDestTable.SelectedIndex = 0
                Return True
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmFieldCalculator:SetAndPrepareDialogForDisplaying", ex, "", "unEd")
        End Try
        Return False
    End Function

    Private Sub cmbDestTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDestTable.SelectedIndexChanged
        Try
            cmbDestColumn.Items.Clear()
            lstColumn.Items.Clear()
            If cmbDestTable.SelectedIndex > -1 Then
                For Each col As DataColumn In objTables(cmbDestTable.SelectedItem.ToString).DataTable.Columns
                    ' Byte array columns (geometry, style, photos) are neither read nor filled, and
                    ' auto-increment and read-only columns are not filled.
                    If Not String.Equals(col.DataType.FullName, "System.Byte[]") Then
                        lstColumn.Items.Add(col.ColumnName)
                        If Not col.AutoIncrement AndAlso Not col.ReadOnly Then cmbDestColumn.Items.Add(col.ColumnName)
                    End If
                Next
                If cmbDestColumn.Items.Count > 0 Then cmbDestColumn.SelectedIndex = 0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmFieldCalculator:cmbDestTable_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstColumn_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstColumn.MouseDoubleClick, lstFunction.MouseDoubleClick
        Dim lst As ListBox = CType(sender, ListBox)
        If lst.SelectedIndex > -1 Then
            ' Columns go in as [column] tokens, functions as they are listed, at the caret.
            txtValue.SelectedText = If(lst Is lstColumn, "[" & lst.SelectedItem.ToString & "]", lst.SelectedItem.ToString)
            txtValue.Focus()
        End If
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If cmbDestTable.SelectedIndex > -1 AndAlso cmbDestColumn.SelectedIndex > -1 AndAlso txtValue.Text.Trim.Length > 0 Then
                Me.Cursor = Cursors.WaitCursor
                Dim table_name As String = cmbDestTable.SelectedItem.ToString
                Dim column_name As String = cmbDestColumn.SelectedItem.ToString
                Dim dt As DataTable = objTables(table_name).DataTable

                Dim sColumns(dt.Columns.Count - 1) As String
                For j As Integer = 0 To dt.Columns.Count - 1
                    sColumns(j) = dt.Columns(j).ColumnName
                Next

                Dim parser As New unEdParser
                Dim strValue As String
                Dim row As DataRow
                ' The row index is also the feature index that the geometry functions read.
                For i As Integer = 0 To dt.Rows.Count - 1
                    row = dt.Rows(i)
                    ' Disabled (deleted) features are skipped, and unselected ones with "selected only".
                    If dt.Columns.Contains("ENABLED") AndAlso row("ENABLED").Equals(False) Then Continue For
                    If chkSelectedOnly.Checked AndAlso dt.Columns.Contains("SELECTED") AndAlso Not row("SELECTED").Equals(True) Then Continue For

                    strValue = parser.ParseExpression(txtValue.Text.Trim, sColumns, row, table_name, i)
                    If parser.IsError Then
                        Me.Cursor = Cursors.Default
                        MessageBox.Show(parser.ErrorDescription, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit For
                    End If
                    If strValue.Length > 0 Then
                        row(column_name) = strValue
                    Else
                        row(column_name) = DBNull.Value
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmFieldCalculator:cmdApply_Click", ex, "", "unEd")
        Finally
            ' The property grid and the map show the new values.
            Me.Cursor = Cursors.Default
            unEdProperiesEditor.FillPropertyGrid()
            CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
