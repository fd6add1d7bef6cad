Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Triangulate
Imports sellaTia.TypeLib

''' <summary>
''' Delaunay triangulation of the model's points by NetTopologySuite. The triangles are added to the list
''' given and refer to the points by their index; of points with the same X and Y the first is used.
''' </summary>
Friend Class sellaTiaDMTDelaunay

    Public Sub Triangulate(ByVal points As List(Of unEdPoint), ByVal triangles As List(Of sellaTiaDMTTin.cTriangle))
        Dim index_of_site As New Dictionary(Of Coordinate, Integer)
        For i As Integer = 0 To points.Count - 1
            Dim site As New Coordinate(points(i).X, points(i).Y)
            If Not index_of_site.ContainsKey(site) Then index_of_site.Add(site, i)
        Next
        Dim builder As New DelaunayTriangulationBuilder
        builder.SetSites(index_of_site.Keys)
        For Each corners As Coordinate() In builder.GetSubdivision().GetTriangleCoordinates(False)
            triangles.Add(New sellaTiaDMTTin.cTriangle With {.vv0 = index_of_site(corners(0)), .vv1 = index_of_site(corners(1)), .vv2 = index_of_site(corners(2))})
        Next
    End Sub

End Class
