Imports sellaTia.TypeLib

''' <summary>
''' Creates features of a point, line or polygon table from coordinates typed or pasted
''' (Ctrl+V) into the grid: one point feature a row, or one line or polygon of all rows.
''' </summary>
Friend Class unEdFrmCreateFeatureShape

    Private hlp As HelpProvider

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmCreateFeatureShape_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)

        For Each kvpTable As KeyValuePair(Of String, clsFeatureTable) In objTables
            Select Case kvpTable.Value.FeatureType
                Case enumFeatureType.Point, enumFeatureType.Edge, enumFeatureType.Region
                    cmbTable.Items.Add(kvpTable.Key)
            End Select
        Next
        If cmbTable.Items.Count > 0 Then cmbTable.SelectedIndex = 0
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If cmbTable.SelectedIndex > -1 Then
                Dim table As clsFeatureTable = objTables(cmbTable.SelectedItem.ToString)
                Dim points As New List(Of unEdPoint)
                For Each r As DataGridViewRow In DataGrid.Rows
                    ' Rows without a number in X or Y are skipped; an empty Z is 0.
                    If IsNumeric(r.Cells(0).Value) AndAlso IsNumeric(r.Cells(1).Value) Then
                        points.Add(New unEdPoint(CDbl(r.Cells(0).Value), CDbl(r.Cells(1).Value), If(IsNumeric(r.Cells(2).Value), CDbl(r.Cells(2).Value), 0)))
                    End If
                Next

                Dim ListOfVertexes As New List(Of List(Of unEdPoint))
                If table.FeatureType = enumFeatureType.Point Then
                    For Each p As unEdPoint In points
                        ListOfVertexes.Add(New List(Of unEdPoint) From {p})
                    Next
                ElseIf points.Count > 1 Then
                    ListOfVertexes.Add(points)
                End If

                Dim f As IFeature
                For Each vertexes As List(Of unEdPoint) In ListOfVertexes
                    f = New clsFeature(New clsGraphicObject(table.FeatureType, vertexes))
                    table.FeatureAdd(f)
                    ' A new line is connected by the connectivity rules, as one drawn on the map.
                    If f IsNot Nothing Then DirectCast(f, clsFeature).UpdateListOfConnectedFeatures_ByConnectivityRules(False, True)
                Next

                If ListOfVertexes.Count > 0 Then
                    DataGrid.Rows.Clear()
                    CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmCreateFeatureShape:cmdApply_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DataGrid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DataGrid.KeyUp
        If e.KeyCode = Keys.C AndAlso e.Control Then
            DataGridViewCopyData(DataGrid)
        ElseIf e.KeyCode = Keys.V AndAlso e.Control Then
            DataGridViewPasteData(DataGrid, True)
        End If
    End Sub

End Class
