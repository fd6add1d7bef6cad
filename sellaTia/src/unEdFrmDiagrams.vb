Imports sellaTia.TypeLib

''' <summary>
''' Builds the convex hull, the Delaunay triangles or the Voronoi cells of the vertexes of one
''' table's features (unEdGeomDiagrams) and stores them as polygons in a new or an existing table.
''' </summary>
Friend Class unEdFrmDiagrams

    Private hlp As HelpProvider

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    Private Sub unEdFrmDiagrams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)

        With lstList.Items
            .Clear()
            ' This order (hull, triangulation, Voronoi) is the index that cmdApply_Click switches on.
            .Add(UpdateLanguageOfItem("unEdFrmDiagrams.convex_hull"))
            .Add(UpdateLanguageOfItem("unEdFrmDiagrams.delaunay"))
            .Add(UpdateLanguageOfItem("unEdFrmDiagrams.voronoi"))
        End With

        ' Any spatial table gives the vertexes; only polygon tables can take the result.
        For Each kvpTable As KeyValuePair(Of String, clsFeatureTable) In objTables
            If kvpTable.Value.FeatureType <> enumFeatureType.ftNonSpatial Then cmbSourceTable.Items.Add(kvpTable.Key)
            If kvpTable.Value.FeatureType = enumFeatureType.Region Then cmbExistingTable.Items.Add(kvpTable.Key)
        Next
        If cmbSourceTable.Items.Count > 0 Then cmbSourceTable.SelectedIndex = 0
        If cmbExistingTable.Items.Count > 0 Then cmbExistingTable.SelectedIndex = 0
        rabNew.Checked = True
        cmbExistingTable.Enabled = False
        lstList.SelectedIndex = 0
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If cmbSourceTable.SelectedIndex > -1 AndAlso lstList.SelectedIndex > -1 Then
                Me.Cursor = Cursors.WaitCursor

                Dim points As New List(Of unEdPoint)
                For Each f As IFeature In objTables(cmbSourceTable.SelectedItem.ToString).Features
                    If f.Enabled AndAlso (f.Selected OrElse Not chkSelectedOnly.Checked) Then points.AddRange(f.GraphicObject.Vertexes)
                Next

                Dim polygons As New List(Of List(Of unEdPoint))
                Select Case lstList.SelectedIndex
                    Case 0
                        polygons.Add(unEdGeomDiagrams.GDAL_MakeConvexHull(points))
                    Case 1
                        polygons = unEdGeomDiagrams.GDAL_DelaunayTriangulation(points)
                    Case 2
                        polygons = unEdGeomDiagrams.GDAL_VoronoiTessellation(points)
                End Select

                Dim target_table As String
                If rabExisting.Checked AndAlso cmbExistingTable.SelectedIndex > -1 Then
                    target_table = cmbExistingTable.SelectedItem.ToString
                Else
                    target_table = txtNewTable.Text
                    ' On a name clash the time is appended and written back, so the shown name
                    ' matches the created table.
                    If objTables.ContainsKey(target_table) Then
                        target_table = target_table & "_" & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString
                        txtNewTable.Text = target_table
                    End If
                    CreateNewTable(target_table, "unassigned", enumFeatureType.Region, "")
                End If

                Dim fgr As IFeature
                For Each polygon As List(Of unEdPoint) In polygons
                    If polygon IsNot Nothing AndAlso polygon.Count > 2 Then
                        fgr = New clsFeature(New clsGraphicObject(enumFeatureType.Region, polygon))
                        objTables(target_table).FeatureAdd(fgr)
                    End If
                Next

                Me.Cursor = Cursors.Default
                Dim frm As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
                frm.RefreshListOfData()
                frm.PublicRedrawAll(0, Nothing)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmDiagrams:cmdApply_Click", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged, cmbSourceTable.SelectedIndexChanged
        ' The new table is named after the diagram and the source table.
        If lstList.SelectedIndex > -1 AndAlso cmbSourceTable.SelectedIndex > -1 Then
            txtNewTable.Text = String.Format("{0}_{1}", lstList.SelectedItem.ToString, cmbSourceTable.SelectedItem.ToString)
        End If
    End Sub

    Private Sub rabExisting_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rabExisting.CheckedChanged
        cmbExistingTable.Enabled = rabExisting.Checked
        txtNewTable.Enabled = Not rabExisting.Checked
    End Sub

End Class
