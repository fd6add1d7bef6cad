Imports System.Data
Imports System.IO
Imports sellaTia.DMT
Imports sellaTia.TypeLib

Namespace DMT

    ''' <summary>
    ''' The terrain plug-in as the main program creates it. Its menu actions refuse without a licence, so each
    ''' test starts with what an action calls after the check. The terrain is the plane z = 1 + x + 2y.
    ''' </summary>
    Public Class DMTTests

        Private Shared ReadOnly plugin As IPlugin = OpenMainFormAndPlugin()


        Private Shared Function OpenMainFormAndPlugin() As IPlugin
            MainWindow.Form()
            Return New unEdDMT
        End Function

        ''' <summary>
        ''' The square 0..10 x 0..10 as two triangles, or its lower-left half alone.
        ''' </summary>
        Private Shared Sub UseSquareTin(Optional lower_left_half_only As Boolean = False)
            sellaTiaDMTTin.ListOfPoints = New List(Of unEdPoint) From {New unEdPoint(0, 0, 1), New unEdPoint(10, 0, 11), New unEdPoint(0, 10, 21), New unEdPoint(10, 10, 31)}
            sellaTiaDMTTin.ListOfTriangles = New List(Of sellaTiaDMTTin.cTriangle) From {New sellaTiaDMTTin.cTriangle With {.vv0 = 0, .vv1 = 1, .vv2 = 2}}
            If Not lower_left_half_only Then sellaTiaDMTTin.ListOfTriangles.Add(New sellaTiaDMTTin.cTriangle With {.vv0 = 1, .vv1 = 3, .vv2 = 2})
        End Sub

        <Fact>
        Public Sub LoadDMTModel_TextPoints_AreTriangulated()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_points.txt")
            IO.File.WriteAllLines(file, {"X Y Z", "0 0 1", "10 0 11", "0 10 21", "5 5 16", "10 10 31", "5 5 16"})
            sellaTiaDMTTin.LoadDMTModel(file)
            ' The header is skipped and the repeated point dropped; the square and its centre give four triangles.
            Assert.Equal(5, sellaTiaDMTTin.ListOfPoints.Count)
            Assert.Equal(4, sellaTiaDMTTin.ListOfTriangles.Count)
            Assert.True(plugin.RunFunction("is_dmt"))
            Assert.Equal(9, sellaTiaDMTTin.GetZValue(2, 3), 6)
            ' A blank first line or a one-word header is skipped like any other header, and a text line after it is skipped too.
            For Each header As String() In {({""}), ({"Points"}), ({"", "X Y Z"})}
                IO.File.WriteAllLines(file, header.Concat({"0 0 1", "10 0 11", "0 10 21"}))
                sellaTiaDMTTin.LoadDMTModel(file)
                Assert.Equal(3, sellaTiaDMTTin.ListOfPoints.Count)
            Next
        End Sub

        <Fact>
        Public Sub LoadDMTModel_AsciiGrid_CellCentresLieAboveTheLowerLeftCorner()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_grid.tif")
            IO.File.WriteAllLines(file, {"ncols 2", "nrows 2", "xllcorner 100", "yllcorner 200", "cellsize 10", "1 2", "3 4"})
            sellaTiaDMTTin.ListOfPoints.Clear()
            sellaTiaDMTTin.ListOfTriangles.Clear()
            sellaTiaDMTTin.LoadDMTModel(file)
            Assert.Equal({"105 215 1", "115 215 2", "105 205 3", "115 205 4"}, sellaTiaDMTTin.ListOfPoints.Select(Function(p) $"{p.X} {p.Y} {p.Z}"))
            Assert.Equal(2, sellaTiaDMTTin.ListOfTriangles.Count)
        End Sub

        <Fact>
        Public Sub LoadDMTModel_GeoTiff_SingleStripWhoseOffsetAndCountStandInTheEntry()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_strip.tif")
            ' Header; the 2 x 2 heights 1..4 (16 bit) at 8; pixel scale at 16 and tie point at 40; the directory at 88.
            ' An LZW (compression 5) file, or a tiled one (tile width 2, its offset and count in place of the strip's),
            ' cannot be read and builds no model; the plain file after them, with no compression entry, is read.
            ' Each file is written little-endian ("II"), then big-endian ("MM"); a single SHORT fills the first two bytes of its entry.
            ' A grid with no-data height 1 opened first leaves no such value behind: the plain file keeps its height 1.
            IO.File.WriteAllLines(file, {"ncols 2", "nrows 2", "xllcorner 100", "yllcorner 200", "cellsize 10", "NODATA_value 1", "1 2", "3 4"})
            sellaTiaDMTTin.LoadDMTModel(file)
            For Each order As Byte In New Byte() {73, 77}
                For Each extra As Integer() In {({259, 3, 1, 5}), ({322, 3, 1, 2}), Nothing}
                    Using w As New BinaryWriter(IO.File.Create(file))
                        Dim put As Action(Of Byte()) = Sub(bytes) w.Write(If(order = 77, bytes.Reverse().ToArray(), bytes))
                        w.Write(New Byte() {order, order}) : put(BitConverter.GetBytes(42S)) : put(BitConverter.GetBytes(88))
                        For Each z As Short In {1, 2, 3, 4} : put(BitConverter.GetBytes(z)) : Next
                        For Each d As Double In {10, 10, 0, 0, 0, 0, 100, 220, 0} : put(BitConverter.GetBytes(d)) : Next
                        Dim entries()() As Integer = {({256, 3, 1, 2}), ({257, 3, 1, 2}), ({258, 3, 1, 16}), ({273, 4, 1, 8}), ({279, 4, 1, 8}), ({339, 3, 1, 1}), ({33550, 12, 3, 16}), ({33922, 12, 6, 40})}
                        If extra IsNot Nothing Then entries = entries.Append(extra).ToArray()
                        If extra IsNot Nothing AndAlso extra(0) = 322 Then entries(3)(0) = 324 : entries(4)(0) = 325
                        put(BitConverter.GetBytes(CShort(entries.Length)))
                        For Each e As Integer() In entries
                            put(BitConverter.GetBytes(CUShort(e(0)))) : put(BitConverter.GetBytes(CShort(e(1)))) : put(BitConverter.GetBytes(e(2)))
                            If e(1) = 3 Then put(BitConverter.GetBytes(CUShort(e(3)))) : put(New Byte(1) {}) Else put(BitConverter.GetBytes(e(3)))
                        Next
                        w.Write(0)
                    End Using
                    sellaTiaDMTTin.ListOfPoints.Clear()
                    sellaTiaDMTTin.ListOfTriangles.Clear()
                    sellaTiaDMTTin.LoadDMTModel(file)
                    Assert.Equal(If(extra Is Nothing, {"105 215 1", "115 215 2", "105 205 3", "115 205 4"}, {}), sellaTiaDMTTin.ListOfPoints.Select(Function(p) $"{p.X} {p.Y} {p.Z}"))
                Next
            Next
        End Sub

        <Fact>
        Public Sub LoadDMTModel_TextPoints_ReadsCommaDecimals_UnderAnEnglishCulture()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_comma_points.txt")
            IO.File.WriteAllLines(file, {"0,5 0,5 2,5", "10,5 0,5 12,5", "0,5 10,5 22,5"})
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                sellaTiaDMTTin.LoadDMTModel(file)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            ' "0,5" is half a metre, not 5 read with "," as the thousands separator.
            Assert.Equal(9, sellaTiaDMTTin.GetZValue(2, 3), 6)
            ' Under a comma culture a first line with decimal points is a point, not a header.
            IO.File.WriteAllLines(file, {"0.5 0.5 2.5", "10.5 0.5 12.5", "0.5 10.5 22.5"})
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
            Try
                sellaTiaDMTTin.LoadDMTModel(file)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(3, sellaTiaDMTTin.ListOfPoints.Count)
        End Sub

        <Fact>
        Public Sub LoadDMTModel_LandXml_FacesFindTheirPointsById_AfterASkippedPoint()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_surface.xml")
            ' P holds "northing easting height"; point 2 has no coordinates and is skipped.
            IO.File.WriteAllText(file, "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2""><Surfaces><Surface name=""S""><Definition surfType=""TIN""><Pnts>" &
                "<P id=""1"">0 0 1</P><P id=""2"">5</P><P id=""3"">0 10 11</P><P id=""4"">10 0 21</P></Pnts><Faces><F>1 3 4</F></Faces></Definition></Surface></Surfaces></LandXML>")
            sellaTiaDMTTin.LoadDMTModel(file)
            Assert.Equal(3, sellaTiaDMTTin.ListOfPoints.Count)
            Assert.Equal(9, sellaTiaDMTTin.GetZValue(2, 3), 6)
        End Sub

        <Fact>
        Public Sub LoadDMTModel_LandXml_ReadsDecimalPoints_UnderACommaCultureWithAnEnglishUI()
            Dim file As String = Path.Combine(Path.GetTempPath(), "sellaTia_dmt_surface_decimals.xml")
            IO.File.WriteAllText(file, "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2""><Surfaces><Surface name=""S""><Definition surfType=""TIN""><Pnts>" &
                "<P id=""1"">0.5 0.5 2.5</P><P id=""2"">0.5 10.5 12.5</P><P id=""3"">10.5 0.5 22.5</P></Pnts><Faces><F>1 2 3</F></Faces></Definition></Surface></Surfaces></LandXML>")
            Dim thread As Threading.Thread = Threading.Thread.CurrentThread
            Dim culture As Globalization.CultureInfo = thread.CurrentCulture, ui_culture As Globalization.CultureInfo = thread.CurrentUICulture
            thread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
            thread.CurrentUICulture = New Globalization.CultureInfo("en-US")
            Try
                sellaTiaDMTTin.LoadDMTModel(file)
            Finally
                thread.CurrentCulture = culture
                thread.CurrentUICulture = ui_culture
            End Try
            Assert.Equal({"0.5 0.5 2.5", "10.5 0.5 12.5", "0.5 10.5 22.5"}, sellaTiaDMTTin.ListOfPoints.Select(Function(p) $"{p.X} {p.Y} {p.Z}"))
        End Sub

        <Fact>
        Public Sub GetZValue_InsideATriangleIsThePlaneHeight_OutsideZero()
            UseSquareTin(True)
            Assert.Equal(9, sellaTiaDMTTin.GetZValue(2, 3), 6)
            Assert.Equal(0, sellaTiaDMTTin.GetZValue(8, 8), 6)
        End Sub

        <Fact>
        Public Sub ToolsApply_FillsHeightsIntoColumnAndVertexes_OfAPointTable()
            UseSquareTin()
            CreateNewTable("dmt_points", "unassigned", enumFeatureType.Point)
            Dim table As clsFeatureTable = objTables("dmt_points")
            table.ColumnAdd(New DataColumn("height", GetType(Double)))
            For Each xy As Double() In {New Double() {2, 3}, New Double() {50, 50}}
                Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, New List(Of unEdPoint) From {New unEdPoint(xy(0), xy(1), 7)}), table.Features.Count, "P" & table.Features.Count)
                table.FeatureAdd(f)
                f.DataRow("height") = 7.0
            Next
            Using tools As New unEdDMTTools
                tools.Show()
                tools.cbTable.SelectedItem = "dmt_points"
                tools.cbColumn.SelectedItem = "height"
                tools.chbColumn.Checked = True
                tools.chbGraphicObject.Checked = True
                tools.cmdApply.PerformClick()
            End Using
            Dim inside As IFeature = table.Features(0), outside As IFeature = table.Features(1)
            Assert.Equal({9.0, 9.0}, {CDbl(inside.DataRow("height")), inside.GraphicObject.Vertexes(0).Z})
            ' Outside the model the height is the 0 that GetZValue returns when no triangle holds the point.
            Assert.Equal({0.0, 0.0}, {CDbl(outside.DataRow("height")), outside.GraphicObject.Vertexes(0).Z})
            objTables.Remove("dmt_points")
        End Sub

        <Fact>
        Public Sub GetTerrainBreaks_GivesEveryEdgeCrossedWithItsHeight()
            UseSquareTin()
            Dim breaks As New List(Of unEdPoint)
            plugin.RunFunction("get_terrain_breaks", New unEdPoint(-5, 5, 0), New unEdPoint(15, 5, 0), breaks)
            ' The left edge, the diagonal (an edge of both triangles, given once) and the right edge.
            Assert.Equal({"0 5 11", "5 5 16", "10 5 21"}, breaks.OrderBy(Function(p) p.X).Select(Function(p) $"{p.X} {p.Y} {p.Z}"))
        End Sub

    End Class

End Namespace
