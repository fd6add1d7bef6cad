Imports System.Data
Imports sellaTia.TypeLib

Namespace MainProgram

    ''' <summary>
    ''' Feature tables built as the plug-ins build them, through the main program's object factory.
    ''' </summary>
    Public Class FeatureTableTests

        Private ReadOnly factory As IObjectFactory = New clsObjectFactory

        Private Function NewTable(name As String, type As enumFeatureType) As IFeatureTable
            Dim table As IFeatureTable = factory.GetNewFeatureTable(type, name, True)
            table.ColumnAdd(New DataColumn("depth", GetType(Double)))
            Return table
        End Function

        ''' <summary>
        ''' Adds a feature of the given vertexes (x, y pairs) and depth.
        ''' </summary>
        Private Function AddFeature(table As IFeatureTable, type As enumGraphicObjectType, id As String, depth As Double, ParamArray xy() As Double) As IFeature
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            Dim f As IFeature = factory.GetNewFeature(factory.GetNewGraphicObject(type, points), table.Features.Count, id)
            table.FeatureAdd(f)
            f.DataRow("depth") = depth
            Return f
        End Function

        <Fact>
        Public Sub PointLineAndPolygonFeatures_KeepExtentsAndAttributes()
            Dim points As IFeatureTable = NewTable("points", enumFeatureType.Point)
            Dim a As IFeature = AddFeature(points, enumGraphicObjectType.POINT, "A", 1.5, 10, 20)
            AddFeature(points, enumGraphicObjectType.POINT, "B", 3, 110, 70)
            ' A single point is widened by 0.2 on each side.
            Assert.Equal(9.8, a.GraphicObject.Extends.Xmin, 6)
            Assert.Equal(70.2, points.Extends.Ymax, 6)

            Dim lines As IFeatureTable = NewTable("lines", enumFeatureType.Edge)
            Dim l As IFeature = AddFeature(lines, enumGraphicObjectType.UsekObjekt, "L", 2.5, 0, 0, 30, 40, 60, 0)
            Assert.Equal(New Double() {0, 0, 60, 40}, {l.GraphicObject.Extends.Xmin, l.GraphicObject.Extends.Ymin, l.GraphicObject.Extends.Xmax, l.GraphicObject.Extends.Ymax})

            Dim regions As IFeatureTable = NewTable("regions", enumFeatureType.Region)
            AddFeature(regions, enumGraphicObjectType.enumPolygon, "R", 4, 0, 0, 0, 50, 80, 50, 80, 0)
            Assert.Equal(80, regions.Extends.Xmax, 6)

            Assert.Equal(3.0, CDbl(points.Feature("B").DataRow("depth")))
            Assert.Equal(2.5, CDbl(lines.Feature("L").DataRow.Item("depth")))
            Assert.Equal({"B"}, points.SelectObjectIDs("depth > 2"))
            Assert.Same(a, points.SelectFeatures("UNEDID='A'")(0))
        End Sub

        ''' <summary>
        ''' Selection, deletion and removal go through the feature and must show in the DataTable
        ''' filters; feature i stays on row i.
        ''' </summary>
        <Fact>
        Public Sub SelectedDeletedAndRemovedFeatures_ShowInTheDataTable()
            Dim t As IFeatureTable = NewTable("t", enumFeatureType.Point)
            Dim a As IFeature = AddFeature(t, enumGraphicObjectType.POINT, "A", 0, 0, 0)
            Dim b As IFeature = AddFeature(t, enumGraphicObjectType.POINT, "B", 0, 1, 1)
            Dim c As IFeature = AddFeature(t, enumGraphicObjectType.POINT, "C", 0, 2, 2)
            Dim unnamed As IFeature = AddFeature(t, enumGraphicObjectType.POINT, "", 0, 3, 3)
            b.Selected = True
            c.Enabled = False

            ' A feature added without an ID is named by its OBJECTID.
            Assert.Equal("4", unnamed.sellaTiaID)
            Assert.Equal({"B"}, t.SelectObjectIDs("ENABLED=True and SELECTED=True"))
            Assert.Equal({"A", "B", "4"}, t.SelectObjectIDs("ENABLED=True"))
            Dim table As clsFeatureTable = DirectCast(t, clsFeatureTable)
            Assert.Equal({"C"}, table.GetListOfDeletedFeaturesIDs())
            Assert.Same(c, table.GetDeletedFeature("C"))
            Assert.Null(table.GetDeletedFeature("A"))

            t.FeatureRemove(0)
            Assert.Equal(0, b.Index)
            Assert.Same(b.DataRow, t.DataTable.Rows(0))
            Assert.Same(unnamed, t.Features(2))
        End Sub

        ''' <summary>
        ''' A copied table (as the table dialog copies one) rebuilds its features from the SHAPE, STYLE
        ''' and connection columns, the way a loaded project does.
        ''' </summary>
        <Fact>
        Public Sub CopiedTable_RebuildsFeaturesFromItsRows()
            Dim pipes As IFeatureTable = NewTable("pipes", enumFeatureType.Edge)
            Dim p As IFeature = AddFeature(pipes, enumGraphicObjectType.UsekObjekt, "P1", 1.2, 0, 0, 10, 5, 20, 0)
            p.ToConnection = factory.GetNewFeatureConnection("nodes", "N2", 5)

            Dim copy As IFeatureTable = unEdFeatures.GetNewTable("copy", enumFeatureType.Edge, True)
            copy.Copy(pipes)

            Dim q As IFeature = copy.Feature("P1")
            Assert.Equal(New Double() {0, 0, 10, 5, 20, 0}, q.GraphicObject.Vertexes.SelectMany(Function(v) {v.X, v.Y}))
            Assert.Equal("N2", q.ToConnection.FeatureID)
            Assert.Equal(5.0F, q.ToConnection.FeatureAddress)
            Assert.Equal(1.2, CDbl(q.DataRow("depth")))
            Assert.Equal(p.Style.FeatureType, q.Style.FeatureType)
        End Sub

        ''' <summary>
        ''' The SHAPE column as other programs and a saved line of several parts leave it: big-endian WKB
        ''' is read in its order, and the type in the last byte is that of the whole line.
        ''' </summary>
        <Fact>
        Public Sub CopiedTable_ReadsBigEndianWKB_AndTheTypeOfALineOfParts()
            Dim pipes As IFeatureTable = NewTable("pipes", enumFeatureType.Edge)
            ' LINESTRING (1 2, 3 4), big-endian
            Dim wkb As New List(Of Byte) From {0, 0, 0, 0, 2, 0, 0, 0, 2}
            For Each v As Double In {1, 2, 3, 4}
                wkb.AddRange(BitConverter.GetBytes(v).Reverse)
            Next
            AddFeature(pipes, enumGraphicObjectType.UsekObjekt, "P1", 0, 0, 0, 10, 0).DataRow("SHAPE") = wkb.ToArray
            Dim line As IGraphicObject = factory.GetNewGraphicObject(enumGraphicObjectType.LINESTRING3D, New List(Of unEdPoint) From {New unEdPoint(0, 0, 0), New unEdPoint(10, 0, 0)})
            line.PartAdd(factory.GetNewGraphicObject(enumGraphicObjectType.LINESTRING3D, New List(Of unEdPoint) From {New unEdPoint(0, 5, 0), New unEdPoint(10, 5, 0)}))
            pipes.FeatureAdd(factory.GetNewFeature(line, pipes.Features.Count, "P2"))

            Dim copy As IFeatureTable = unEdFeatures.GetNewTable("copy", enumFeatureType.Edge, True)
            copy.Copy(pipes)

            Assert.Equal(New Double() {1, 2, 3, 4}, copy.Feature("P1").GraphicObject.Vertexes.SelectMany(Function(v) {v.X, v.Y}))
            Assert.Equal(enumGraphicObjectType.LINESTRING3D, copy.Feature("P2").GraphicObject.Type)
        End Sub

        ''' <summary>
        ''' Upstream and downstream neighbours follow the From and To connections of the project's
        ''' tables; swapping the connections turns the pipe round.
        ''' </summary>
        <Fact>
        Public Sub ConnectedFeatures_FollowConnectionsAndSwap()
            Dim nodes As IFeatureTable = NewTable("nodes", enumFeatureType.Point)
            Dim pipes As IFeatureTable = NewTable("pipes", enumFeatureType.Edge)
            objTables("nodes") = CType(nodes, clsFeatureTable)
            objTables("pipes") = CType(pipes, clsFeatureTable)
            Try
                Dim n1 As IFeature = AddFeature(nodes, enumGraphicObjectType.POINT, "N1", 0, 0, 0)
                Dim n2 As IFeature = AddFeature(nodes, enumGraphicObjectType.POINT, "N2", 0, 10, 0)
                Dim p As clsFeature = AddFeature(pipes, enumGraphicObjectType.UsekObjekt, "P", 0, 0, 0, 10, 0)
                p.FromConnection = factory.GetNewFeatureConnection("nodes", "N1")
                p.ToConnection = factory.GetNewFeatureConnection("nodes", "N2")

                Assert.Equal({n1}, p.GetNextUpstreamFeatures())
                Assert.Equal({CType(p, IFeature)}, DirectCast(n2, clsFeature).GetListOfUpstreamFeatures())
                Assert.Equal({CType(p, IFeature)}, DirectCast(n1, clsFeature).GetNextDownstreamFeatures())
                Assert.Equal("N1", p.DataRow("FROM_FEATURE_ID"))

                p.SwapConnections()
                Assert.Equal({n1}, p.GetNextDownstreamFeatures())
                Assert.Equal(10.0, p.GraphicObject.Vertex(0).X)
            Finally
                objTables.Remove("nodes")
                objTables.Remove("pipes")
            End Try
        End Sub

        ''' <summary>
        ''' A connection made after a node's lists were built (as the inflow editor connects an inflow
        ''' to a junction whose demands were summed) shows in them at once, and a deleted one goes.
        ''' </summary>
        <Fact>
        Public Sub ConnectedFeatures_SeeConnectionsMadeAfterTheListsWereBuilt()
            Dim nodes As IFeatureTable = NewTable("nodes", enumFeatureType.Point)
            Dim inflows As IFeatureTable = NewTable("inflows", enumFeatureType.Point)
            objTables("nodes") = CType(nodes, clsFeatureTable)
            objTables("inflows") = CType(inflows, clsFeatureTable)
            Try
                Dim service As New unEdServis
                Dim n1 As IFeature = AddFeature(nodes, enumGraphicObjectType.POINT, "J1", 0, 0, 0)
                Dim i1 As IFeature = AddFeature(inflows, enumGraphicObjectType.POINT, "I1", 0, 5, 5)
                Assert.Empty(service.GetListOfUpstreamFeatures(n1))

                i1.ToConnection = factory.GetNewFeatureConnection("nodes", "J1")
                Assert.Equal({i1}, service.GetListOfUpstreamFeatures(n1))
                i1.Enabled = False
                Assert.Empty(service.GetListOfUpstreamFeatures(n1))
            Finally
                objTables.Remove("nodes")
                objTables.Remove("inflows")
            End Try
        End Sub

        ''' <summary>
        ''' Tables a plug-in adds under a name the project holds already all come in, each under a new name.
        ''' </summary>
        <Fact>
        Public Sub TablesAddedUnderATakenName_AllComeIn()
            MainWindow.Form()
            Dim service As New unEdServis
            Dim names As New List(Of String)
            Try
                For i As Integer = 1 To 3
                    Dim t As IFeatureTable = NewTable("imported", enumFeatureType.Point)
                    service.AddTable(t)
                    names.Add(t.Name)
                Next
                Assert.Equal(3, names.Where(Function(n) objTables.ContainsKey(n)).Distinct.Count)
            Finally
                For Each n As String In names
                    objTables.Remove(n)
                Next
            End Try
        End Sub

    End Class

End Namespace
