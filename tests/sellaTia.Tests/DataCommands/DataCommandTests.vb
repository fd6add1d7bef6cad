Imports System.Data
Imports System.Windows.Forms
Imports sellaTia.TypeLib

Namespace DataCommands

    ''' <summary>
    ''' The data and GIS commands of the main window, each through its form as the menu handler opens
    ''' it (New, shown, Apply clicked), on tables made by the test.
    ''' </summary>
    Public Class DataCommandTests
        Implements IDisposable

        ''' <summary>The main window, loaded, that the forms and the by-file jobs find.</summary>
        Private Shared ReadOnly mainForm As unEdMDIForm = MainWindow.Form()


        ''' <summary>
        ''' xUnit builds a new instance of the class for each test, so this runs before every test.
        ''' The tests reuse table names such as "wells", "pipes" and "zones", and the error-path
        ''' test expects objTables to hold exactly the two tables it made, so each test relies on
        ''' starting from the state this call leaves.
        ''' </summary>
        Public Sub New()
            NullProjectObjects()
        End Sub

        ''' <summary>
        ''' Every form a test opens is added here before it is shown, so Dispose can close it even
        ''' when an assertion fails halfway through the test.
        ''' </summary>
        Private ReadOnly opened As New List(Of Form)

        ''' <summary>
        ''' xUnit calls Dispose after each test; closing the forms here keeps one test's windows
        ''' from staying open and being picked up by the next test's Application.OpenForms searches.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            opened.ForEach(Sub(f) f.Close())
        End Sub

        ''' <summary>A feature table of the project with extra columns given as name, type pairs.</summary>
        Private Shared Sub Table(name As String, type As enumFeatureType, ParamArray columns() As Object)
            ' The second argument to CreateNewTable is the same "unassigned" string for every
            ' table made here. The columns come in name, type pairs, read two at a time. For
            ' example, ("depth", GetType(Double), "kind", GetType(String)) adds a Double column
            ' "depth" and then a String column "kind". An odd count would index one past the end
            ' on its last pair.
            CreateNewTable(name, "unassigned", type)
            For i As Integer = 0 To columns.Length - 1 Step 2
                objTables(name).ColumnAdd(New DataColumn(CStr(columns(i)), CType(columns(i + 1), Type)))
            Next
        End Sub

        ''' <summary>A feature of the table's type on the given x, y pairs.</summary>
        Private Shared Function Add(name As String, id As String, ParamArray xy() As Double) As IFeature
            ' Each x, y pair becomes one vertex with z 0, in the given order. Add("pipes", "P1",
            ' 0, 0, 30, 40) gives the two-vertex line (0, 0)–(30, 40).
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            ' Indexed by the numeric value of the table's feature type. The point, Edge and Region
            ' tables built through Add get a POINT, a UsekObjekt and an enumPolygon object here.
            ' The symbol and non-spatial tables in the tests build their rows without Add.
            Dim types() As enumGraphicObjectType = {enumGraphicObjectType.None, enumGraphicObjectType.POINT, enumGraphicObjectType.UsekObjekt, enumGraphicObjectType.enumPolygon}
            ' The new feature's index is the table's count before the add, so features keep their
            ' insertion order. That order is the one Selected and the Features.Select assertions
            ' read.
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(types(objTables(name).FeatureType), points), objTables(name).Features.Count, id)
            objTables(name).FeatureAdd(f)
            Return f
        End Function

        ''' <summary>
        ''' Four corners in the order (x0, y0), (x0, y0 + size), (x0 + size, y0 + size), (x0 + size,
        ''' y0), with no repeated first vertex. Square(…, 0, 0, 10) gives (0, 0), (0, 10), (10, 10),
        ''' (10, 0), so the side from (10, 0) back to (0, 0) is only implied.
        ''' </summary>
        Private Shared Function Square(name As String, id As String, x0 As Double, y0 As Double, size As Double) As IFeature
            Return Add(name, id, x0, y0, x0, y0 + size, x0 + size, y0 + size, x0 + size, y0)
        End Function

        ''' <summary>
        ''' The New constraint lets the form be built the way a menu handler builds it. Registering
        ''' it before Show means Dispose closes it even if Show throws.
        ''' </summary>
        Private Function Shown(Of T As {Form, New})() As T
            Dim frm As New T
            opened.Add(frm)
            frm.Show()
            Return frm
        End Function

        ''' <summary>
        ''' Clicks the button; a message box that the click shows is closed (or given the answer), and its text returned.
        ''' </summary>
        Private Shared Function Click(button As Button, Optional answer As DialogResult = DialogResult.None) As String
            ' Stays Nothing when no message box appears during the click. The blank-expression
            ' check asserts exactly that Nothing.
            Dim message As String = Nothing
            ' A Windows Forms timer ticks through the UI message loop. A modal message box opened
            ' by the click keeps pumping that loop, so the handler runs while PerformClick is
            ' still blocked inside the box.
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       ' The box is found by its type name, and its text is read
                                       ' from the private field msgbox_text by reflection. When a
                                       ' click shows more than one box, the text of the last one
                                       ' read wins.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                           message = CStr(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                           ' With no answer the box is simply closed. Otherwise
                                           ' setting DialogResult ends the modal box with that
                                           ' answer, such as Yes for the data-relation question.
                                           If answer = DialogResult.None Then box.Close() Else box.DialogResult = answer
                                       Next
                                   End Sub
                ' The timer must start before the click, because PerformClick does not return
                ' until any modal box it opens is closed.
                t.Start()
                button.PerformClick()
            End Using
            Return message
        End Function

        ''' <summary>Clicks the menu item; the file dialog that the click opens is given the file and accepted.</summary>
        Private Shared Sub ClickWithFile(item As ToolStripItem, file As String)
            ' Same timer technique as Click, but for the file dialog a menu item opens.
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       ' The dialog is found by its type name. Its editable combo
                                       ' box (DropDown style, not DropDownList) takes the path as
                                       ' typed text, and its accept button confirms it. First
                                       ' throws if the dialog has no such combo box.
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "DialogForm").ToList
                                           dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                           CType(dialog.AcceptButton, Button).PerformClick()
                                       Next
                                   End Sub
                t.Start()
                item.PerformClick()
            End Using
        End Sub

        ''' <summary>The table window's structure view of the table, opened from the project explorer.</summary>
        Private Function StructureOf(name As String) As unEdFrmTableEdit
            ' Opens the structure view the way the project explorer's context menu does. The list
            ' is refreshed so the new table has a node, and that node is selected first.
            Dim explorer As New unEdFrmDataset
            explorer.RefreshListOfData()
            ' Nodes.Find searches the whole tree by node key; Single requires exactly one node
            ' keyed by the table name.
            explorer.tvData.SelectedNode = explorer.tvData.Nodes.Find(name, True).Single
            ' The private handler is called by reflection with the structure menu item as sender,
            ' which is how the handler tells which menu entry was chosen.
            explorer.GetType.GetMethod("ctxMenu_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(explorer, {explorer.ctxMenuStructure, EventArgs.Empty})
            ' The view just opened is taken as the last table window docked in the main window,
            ' and it is registered so Dispose closes it.
            opened.Add(mainForm.dockPanel.Contents.OfType(Of unEdFrmTableEdit).Last)
            Return CType(opened.Last, unEdFrmTableEdit)
        End Function

        Private Shared Function Names(columns As DataColumnCollection) As String()
            ' Column names in table order with the system columns left out. The move-up assertions
            ' compare exactly this order.
            Return columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).Where(Function(n) Not unEdSystemColumns.Contains(n)).ToArray
        End Function

        Private Shared Function Selected(name As String) As String()
            ' Ids of the selected features in the table's insertion order. For example, after the
            ' attribute query on four wells it gives {"W2", "W4"}.
            Return objTables(name).Features.Where(Function(f) f.Selected).Select(Function(f) f.sellaTiaID).ToArray
        End Function

        <Fact>
        Public Sub QueryByAttributes_SelectsTheFeaturesOfTheFormula()
            Table("wells", enumFeatureType.Point, "depth", GetType(Double), "kind", GetType(String))
            For i As Integer = 1 To 4
                ' Depths 10, 20, 30, 40 and kinds flat, deep, flat, deep. "depth > 15" keeps W2,
                ' W3 and W4, and "kind LIKE 'de%'" then drops W3.
                Add("wells", "W" & i, i, i).DataRow("depth") = i * 10
                objTables("wells").Feature("W" & i).DataRow("kind") = If(i Mod 2 = 0, "deep", "flat")
            Next
            Dim frm = Shown(Of unEdFrmQueryAttrib)()
            ' Unchecked so that user tables such as "wells" are listed, not only system tables.
            frm.cbSystemTablesOnly.Checked = False
            frm.cmbTable.SelectedItem = "wells"
            frm.txtValue.Text = "depth > 15 AND kind LIKE 'de%'"
            Click(frm.cmdApply)
            Assert.Equal({"W2", "W4"}, Selected("wells"))
        End Sub

        <Fact>
        Public Sub QueryByAttributes_QuotesAListedValueWithAnApostrophe_AndFindsDuplicatesOfAColumnWithASpace()
            ' Both the column name with a space and the apostrophe in the value need quoting in
            ' the filter expression for the query to match.
            Table("wells", enumFeatureType.Point, "well owner", GetType(String))
            Add("wells", "W1", 1, 1).DataRow("well owner") = "O'Neil"
            Add("wells", "W2", 2, 2).DataRow("well owner") = "O'Neil"
            Add("wells", "W3", 3, 3).DataRow("well owner") = "city"
            Dim frm = Shown(Of unEdFrmQueryAttrib)()
            frm.cbSystemTablesOnly.Checked = False
            frm.cmbTable.SelectedItem = "wells"
            frm.lstColumn.SelectedItem = "well owner"
            ' The values button fills the value list from the chosen column, so "O'Neil" can be
            ' picked from it below.
            Click(frm.btnValues)
            frm.txtValue.Text = "[well owner] = "
            frm.txtValue.SelectionStart = frm.txtValue.TextLength
            ' a double-click on the value puts it into the expression at the caret
            frm.lstValue.SelectedItem = "O'Neil"
            ' The private double-click handler is invoked by reflection with a left two-click
            ' event. The value goes in at the caret, which was moved to the end of "[well owner] =
            ' ".
            frm.GetType.GetMethod("lstValue_MouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm.lstValue, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
            Click(frm.cmdApply)
            Assert.Equal({"W1", "W2"}, Selected("wells"))
            ' The selection is cleared first, so the duplicate search has to select W1 and W2 on
            ' its own rather than leave them selected from the query.
            objTables("wells").SetSelectedAllFeatures(False)
            frm.tcSelectType.SelectedTab = frm.tpFunction
            ' W1 and W2 share "O'Neil" and W3 alone has "city", so only the two O'Neil wells count
            ' as duplicates.
            frm.rbFunctionDuplicityByAttribute.Checked = True
            Click(frm.cmdApply)
            Assert.Equal({"W1", "W2"}, Selected("wells"))
        End Sub

        <Fact>
        Public Sub QueryByLocation_SelectsTheTargetFeaturesInsideTheSource()
            Table("zones", enumFeatureType.Region)
            Square("zones", "Z1", 0, 0, 10)
            Table("wells", enumFeatureType.Point)
            Add("wells", "W1", 5, 5)
            Add("wells", "W2", 15, 5)
            Dim frm = Shown(Of unEdFrmQuerySpace)()
            ' Target tables are ticked in a checked list by their position in its items.
            frm.lstTargetTable.SetItemChecked(frm.lstTargetTable.Items.IndexOf("wells"), True)
            frm.cmbSourceTable.SelectedItem = "zones"
            frm.chkSelectedOnly.Checked = False
            ' The method at list position 3. With it, W1 at (5, 5) in the square 0..10 is selected
            ' and W2 at (15, 5) is not.
            frm.cmbSpatialSelectionMethod.SelectedIndex = 3
            Click(frm.cmdApply)
            Assert.Equal({"W1"}, Selected("wells"))
        End Sub

        ''' <summary>
        ''' "Intersects" from a region stored without its closing vertex: a point on the closing side and a
        ''' line crossing only that side are selected, a point inside is not.
        ''' </summary>
        <Fact>
        Public Sub QueryByLocation_Intersects_TakesTheClosingSideOfTheRegion()
            Table("zones", enumFeatureType.Region)
            Square("zones", "Z1", 0, 0, 10)
            Table("wells", enumFeatureType.Point)
            ' W1 at (5, 0) lies on the implied side from (10, 0) to (0, 0), and W2 at (5, 5) lies
            ' inside.
            Add("wells", "W1", 5, 0)
            Add("wells", "W2", 5, 5)
            Table("drains", enumFeatureType.Edge)
            ' L1 runs from (5, -5) to (5, 5) and crosses y = 0 only at (5, 0), on the implied
            ' side. L2 at x = 20 stays clear of the square.
            Add("drains", "L1", 5, -5, 5, 5)
            Add("drains", "L2", 20, -5, 20, 5)
            Dim frm = Shown(Of unEdFrmQuerySpace)()
            For Each target As String In {"wells", "drains"}
                frm.lstTargetTable.SetItemChecked(frm.lstTargetTable.Items.IndexOf(target), True)
            Next
            frm.cmbSourceTable.SelectedItem = "zones"
            frm.chkSelectedOnly.Checked = False
            ' The method at list position 0, the "Intersects" of the summary.
            frm.cmbSpatialSelectionMethod.SelectedIndex = 0
            Click(frm.cmdApply)
            Assert.Equal({"W1"}, Selected("wells"))
            Assert.Equal({"L1"}, Selected("drains"))
        End Sub

        ''' <summary>
        ''' Voronoi cells of a 3 x 3 grid of points 10 apart: the middle point's cell is the square halfway
        ''' to its neighbours, its corners the centres of the circles through the right-angled triangles.
        ''' </summary>
        <Fact>
        Public Sub Diagrams_VoronoiCellOfTheMiddleOfAGrid_IsItsSquare()
            Table("wells", enumFeatureType.Point)
            For i As Integer = 0 To 8
                ' i Mod 3 gives the column and i \ 3 the row. W4 is (10, 10) in the middle of the
                ' grid from (0, 0) to (20, 20).
                Add("wells", "W" & i, 10 * (i Mod 3), 10 * (i \ 3))
            Next
            Dim frm = Shown(Of unEdFrmDiagrams)()
            frm.cmbSourceTable.SelectedItem = "wells"
            frm.chkSelectedOnly.Checked = False
            frm.lstList.SelectedIndex = 2
            ' The proposed name of the output table is read before Apply, because the result is
            ' then looked up by that name.
            Dim name As String = frm.txtNewTable.Text
            Click(frm.cmdApply)
            ' The middle cell's vertices all round to 5 or 15 in both x and y, and its area is 10
            ' × 10 = 100. The absolute value allows either winding order.
            Assert.Contains(objTables(name).Features, Function(f) f.GraphicObject.Vertexes.All(Function(v) {5.0, 15.0}.Contains(Math.Round(v.X, 6)) AndAlso {5.0, 15.0}.Contains(Math.Round(v.Y, 6))) AndAlso
                                Math.Abs(Math.Abs(unEdMath.AreaOfPolygon(f.GraphicObject)) - 100) < 0.000001)
        End Sub

        <Fact>
        Public Sub JoinTables_CopiesTheValueOfTheFeatureAtTheSamePlace()
            Table("nodes", enumFeatureType.Point, "level", GetType(Double))
            Add("nodes", "N1", 0, 0)
            Add("nodes", "N2", 50, 50)
            Table("survey", enumFeatureType.Point, "level", GetType(Double))
            ' S1 lies 0.05 from N2 at (50, 50) and about 70 from N1 at (0, 0). Only N2 takes the
            ' level 251.5 and ends up selected.
            Add("survey", "S1", 50.05, 50).DataRow("level") = 251.5
            Dim frm = Shown(Of unEdFrmJoin)()
            frm.cbTargetTable.SelectedItem = "nodes"
            frm.cbConnectedTable.SelectedItem = "survey"
            frm.rbJoinByLocation.Checked = True
            frm.cbTargetFillColumn.SelectedItem = "level"
            Click(frm.cmdApply)
            Assert.Equal(251.5, objTables("nodes").Feature("N2").DataRow("level"))
            Assert.Equal({"N2"}, Selected("nodes"))
        End Sub

        <Fact>
        Public Sub Aggregation_SumsThePointValuesInsideEachRegion()
            Table("zones", enumFeatureType.Region, "total", GetType(Double))
            Square("zones", "Z1", 0, 0, 10)
            Square("zones", "Z2", 10, 0, 10)
            Table("wells", enumFeatureType.Point, "yield", GetType(Double))
            ' W1 at (2, 2) and W2 at (8, 3) fall in Z1 (0..10), giving 1.5 + 2 = 3.5. W3 at x 30
            ' falls in neither square, and Z2 (10..20) gets 0.
            Add("wells", "W1", 2, 2).DataRow("yield") = 1.5
            Add("wells", "W2", 8, 3).DataRow("yield") = 2
            Add("wells", "W3", 30, 3).DataRow("yield") = 7
            Dim frm = Shown(Of unEdFrmDataAggregation)()
            frm.rbAggregation.Checked = True
            frm.cbTargetTable.SelectedItem = "zones"
            frm.cbTargetColumn.SelectedItem = "total"
            frm.cbSourceTable.SelectedItem = "wells"
            frm.cbSourceColumn.SelectedItem = "yield"
            frm.chkTargetSelectedOnly.Checked = False
            frm.chkSourceSelectedOnly.Checked = False
            Click(frm.cmdApply)
            ' Features are listed in insertion order, so the sequence is Z1's total then Z2's.
            Assert.Equal({3.5, 0.0}, objTables("zones").Features.Select(Function(f) CDbl(f.DataRow("total"))))
        End Sub

        <Fact>
        Public Sub TopologyOverlay_ClipsAPolygonTableByAnother()
            Table("parcels", enumFeatureType.Region)
            Square("parcels", "Z1", 0, 0, 10)
            Table("roads", enumFeatureType.Region)
            ' R1 spans x 5..15 and y -5..5, so it overlaps the parcel in the 5 × 5 square at its
            ' lower right.
            Square("roads", "R1", 5, -5, 10)
            Dim frm = Shown(Of unEdFrmTopologyOverlay)()
            frm.cmbSourceTable.SelectedItem = "parcels"
            frm.cmbHelpTable.SelectedItem = "roads"
            Dim name As String = frm.txtNewTable.Text
            Click(frm.cmdApply)
            Dim clipped As IFeature = objTables(name).Features.Single
            ' Clipping leaves the parcel without the overlap: 100 − 25 = 75.
            Assert.Equal(75.0, Math.Abs(unEdMath.AreaOfPolygon(clipped.GraphicObject)), 6)
            ' The result records both the parcel's and the road's ids in its SOURCEID and USEDID
            ' columns.
            Assert.Equal({"Z1", "R1"}, {clipped.DataRow("SOURCEID"), clipped.DataRow("USEDID")})
        End Sub

        <Fact>
        Public Sub ZonalStatistic_CountsTheRasterValuesInEachZone()
            ' a 4 x 2 raster of 5 m cells as an ASCII grid, its cells as points at their centres
            Dim grid As String = "ncols 4" & vbLf & "nrows 2" & vbLf & "xllcorner 0" & vbLf & "yllcorner 0" & vbLf & "cellsize 5" & vbLf & "1 1 2 3" & vbLf & "1 2 3 3"
            Table("cells", enumFeatureType.Point, "value", GetType(Integer))
            Dim lines() As String = grid.Split(CChar(vbLf))
            For r As Integer = 0 To 1
                Dim values() As String = lines(5 + r).Split(" "c)
                For c As Integer = 0 To 3
                    ' Row 0 is the top row, so its centres sit at y 7.5 and row 1's at y 2.5.
                    ' Columns give x 2.5, 7.5, 12.5, 17.5. For example, r 1, c 2 holds 3 at (12.5,
                    ' 2.5).
                    Add("cells", r & "_" & c, c * 5 + 2.5, (1 - r) * 5 + 2.5).DataRow("value") = CInt(values(c))
                Next
            Next
            Table("zones", enumFeatureType.Region)
            Square("zones", "west", 0, 0, 10)
            Square("zones", "east", 10, 0, 10)
            Dim frm = Shown(Of unEdFrmZonalStatistic)()
            frm.cbSourceTable.SelectedItem = "cells"
            frm.cbSourceColumn.SelectedItem = "value"
            frm.cbTargetTable.SelectedItem = "zones"
            ' The cell width and height are set to match the 5 m spacing of the points.
            frm.txtWX.Text = "5"
            frm.txtHY.Text = "5"
            frm.chkTargetSelectedOnly.Checked = False
            Click(frm.cmdApply)
            ' The output table's name joins the zone and cell table names, and its rows are found
            ' by the zone's id.
            Dim west As DataRow = objTables("zs_zones_cells").DataTable.Rows.Find("west")
            Dim east As DataRow = objTables("zs_zones_cells").DataTable.Rows.Find("east")
            ' west holds the values 1, 1, 1, 2; east 2, 3, 3, 3
            Assert.Equal({4, 2, 3}, {west("zs_values_count"), west("zs_variety_count"), west("zs_majority_1_count")})
            ' The values come back boxed as Single, and the object array is compared with Equals,
            ' so they are written as Single literals. West's majority is 1 (three times) and its
            ' minority 2; east's majority is 3.
            Assert.Equal({1.0F, 2.0F, 3.0F}, {west("zs_majority_1_value"), west("zs_minority_value"), east("zs_majority_1_value")})
        End Sub

        <Fact>
        Public Sub ZonalStatistic_TakesTheMedianFromTheMiddleOfThreeValues()
            ' six 5 m cells of one zone: the value 1 three times, 2 twice and 3 once
            Table("cells", enumFeatureType.Point, "value", GetType(Integer))
            ' Sorted, the six values are 1, 1, 1, 2, 2, 3. A mean of the two middle ones would be
            ' 1.5, but the expected median is 2, the middle of the three distinct values 1, 2, 3.
            Dim values() As Integer = {1, 1, 1, 2, 2, 3}
            For i As Integer = 0 To 5
                ' i Mod 3 and i \ 3 place the cells at x 2.5, 7.5, 12.5 and y 2.5, 7.5, all inside
                ' the 15 × 10 zone.
                Add("cells", "C" & i, (i Mod 3) * 5 + 2.5, (i \ 3) * 5 + 2.5).DataRow("value") = values(i)
            Next
            Table("zones", enumFeatureType.Region)
            Add("zones", "Z1", 0, 0, 0, 10, 15, 10, 15, 0)
            Dim frm = Shown(Of unEdFrmZonalStatistic)()
            frm.cbSourceTable.SelectedItem = "cells"
            frm.cbSourceColumn.SelectedItem = "value"
            frm.cbTargetTable.SelectedItem = "zones"
            frm.txtWX.Text = "5"
            frm.txtHY.Text = "5"
            frm.chkTargetSelectedOnly.Checked = False
            Click(frm.cmdApply)
            Dim zone As DataRow = objTables("zs_zones_cells").DataTable.Rows.Find("Z1")
            Assert.Equal({3, 1.0F, 2.0F}, {zone("zs_variety_count"), zone("zs_majority_1_value"), zone("zs_median_value")})
        End Sub

        <Fact>
        Public Sub CoordinateTransformation_FromWgs84ToSJtsk()
            Table("gps", enumFeatureType.Point)
            ' With EPSG 4326 the x holds longitude 14.42 and the y latitude 50.087.
            Add("gps", "G1", 14.42, 50.087)
            Dim frm = Shown(Of unEdFrmCoorTransform)()
            frm.cmbSourceTable.SelectedItem = "gps"
            frm.rgCoordsTransform.Checked = True
            ' The EPSG codes are chosen by their position in osrEPSGCodes.
            frm.cbSourceEPSG.SelectedIndex = osrEPSGCodes.IndexOf(4326)
            frm.cbTargetEPSG.SelectedIndex = osrEPSGCodes.IndexOf(5514)
            Click(frm.cmdApply)
            Dim p As unEdPoint = objTables("gps").Feature("G1").GraphicObject.Vertex(0)
            ' Prague in Krovak East North: negative, about 743 km west and 1044 km south of the origin
            Assert.InRange(p.X, -744000, -742000)
            ' Both ranges are 2 km wide around the expected position, so small differences in the
            ' transformation parameters still pass.
            Assert.InRange(p.Y, -1045000, -1043000)
            ' a feature without geometry stops the run; the map is redrawn again afterwards
            Add("gps", "G2", 14.42, 50.087).GraphicObject = Nothing
            Click(frm.cmdApply)
            ' The global stop-redrawing flag must be reset even when the run stops early.
            Assert.False(bGlobalStopRedrawing)
        End Sub

        <Fact>
        Public Sub Duplicities_SelectTheLineDrawnTwice()
            Table("pipes", enumFeatureType.Edge)
            Add("pipes", "P1", 0, 0, 10, 0)
            ' P2 is P1 drawn in the opposite direction, so a comparison by location that ignores
            ' direction finds the pair. P3 lies 5 away.
            Add("pipes", "P2", 10, 0, 0, 0)
            Add("pipes", "P3", 0, 5, 10, 5)
            Dim frm = Shown(Of unEdFrmDuplicity)()
            frm.cbTable.SelectedItem = "pipes"
            frm.rbDuplicityByLocation.Checked = True
            Click(frm.cmdApply)
            Assert.Equal({"P1", "P2"}, Selected("pipes"))
            ' by attribute, on a table with only system columns: nothing is searched and no progress is left running
            frm.rbDuplicityByAttribute.Checked = True
            Click(frm.cmdApply)
            ' The cursor back at Default shows the by-attribute run ended without leaving a busy
            ' cursor.
            Assert.Equal(Cursors.Default, mainForm.Cursor)
        End Sub

        <Fact>
        Public Sub CopyOfSelected_OK_CopiesTheSelectedFeatures_AndReportsOK()
            Table("pipes", enumFeatureType.Edge)
            Add("pipes", "P1", 0, 0, 10, 0).Selected = True
            Add("pipes", "P2", 0, 5, 10, 5)
            ' The copy form is given the selected features per table name, so only P1 is offered
            ' for copying.
            Dim frm As New unEdFrmTableCopy With {.DictionaryOfSelected = New Dictionary(Of String, List(Of IFeature)) From {{"pipes", objTables("pipes").GetSelectedFeatures}}}
            Dim result As DialogResult
            Using t As New Timer With {.Interval = 100}
                ' The timer clicks OK once the modal form is visible; ShowDialog returns only
                ' after that click.
                AddHandler t.Tick, Sub() If frm.Visible Then frm.cmdOK.PerformClick()
                t.Start()
                result = frm.ShowDialog()
            End Using
            Assert.Equal(DialogResult.OK, result)
            ' Only the copy P1_c1 is left selected; P1 itself is no longer among the selected
            ' features.
            Assert.Equal({"P1_c1"}, Selected("pipes"))
        End Sub

        <Fact>
        Public Sub TableData_StatisticsOfCellsFromTwoColumns_AreRefused()
            Table("wells", enumFeatureType.Point, "depth", GetType(Double), "yield", GetType(Double))
            Add("wells", "W1", 0, 0).DataRow("depth") = 10.0
            objTables("wells").Feature("W1").DataRow("yield") = 2.0
            Dim data = Shown(Of unEdFrmTableEdit)()
            data.TableName = "wells"
            Dim depth As Integer = data.DataGrid.Columns("depth").Index
            ' a right click on the depth header opens the column menu
            data.GetType.GetMethod("DataGrid_ColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(data, {data.DataGrid, New DataGridViewCellMouseEventArgs(depth, -1, 5, 5, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))})
            data.DataGrid.ClearSelection()
            data.DataGrid.Item(depth, 0).Selected = True
            ' One cell each from depth and yield, so the selection spans two columns.
            data.DataGrid.Item("yield", 0).Selected = True
            Dim boxes As New List(Of String)
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" OrElse TypeOf f Is unEdFrmGridEdit).ToList
                                           boxes.Add(box.GetType.Name)
                                           box.Close()
                                       Next
                                   End Sub
                t.Start()
                data.ctxColumnMenuAggregation.PerformClick()
            End Using
            ' Only one message box appears and no grid editor opens, so statistics over cells from
            ' two columns are refused before any work.
            Assert.Equal({"MessageBoxForm"}, boxes)
        End Sub

        <Fact>
        Public Sub FieldCalculator_FillsAColumnFromAFormulaOverTheRow()
            Table("pipes", enumFeatureType.Edge, "diameter", GetType(Double), "area", GetType(Double))
            Add("pipes", "P1", 0, 0, 30, 40).DataRow("diameter") = 0.5
            Dim frm As New unEdFrmFieldCalculator
            ' The preparation must return True before the form is shown. The same call is used by
            ' every field-calculator check.
            Assert.True(frm.SetAndPrepareDialogForDisplaying(True))
            opened.Add(frm)
            frm.Show()
            frm.cmbDestTable.SelectedItem = "pipes"
            frm.cmbDestColumn.SelectedItem = "area"
            ' The line (0, 0)–(30, 40) is 50 long, so Length() × 0.5 gives 25.
            frm.txtValue.Text = "Length() * [diameter]"
            Click(frm.cmdApply)
            Assert.Equal(25.0, objTables("pipes").Feature("P1").DataRow("area"))
        End Sub

        ''' <summary>
        ''' The centroid of a polygon of more than 1000 vertices (taken relative to its first vertex): a
        ''' regular 1200-gon round (1000, 2000).
        ''' </summary>
        <Fact>
        Public Sub FieldCalculator_CentroidOfAPolygonOfManyVertexes()
            Table("parcels", enumFeatureType.Region, "cx", GetType(Double))
            ' 1200 points on a circle of radius 10 around (1000, 2000), 0.3 degrees (π / 600)
            ' apart, listed as x, y pairs.
            Add("parcels", "Z1", Enumerable.Range(0, 1200).SelectMany(Function(i) {1000 + 10 * Math.Cos(i * Math.PI / 600), 2000 + 10 * Math.Sin(i * Math.PI / 600)}).ToArray)
            Dim frm As New unEdFrmFieldCalculator
            Assert.True(frm.SetAndPrepareDialogForDisplaying(True))
            opened.Add(frm)
            frm.Show()
            frm.cmbDestTable.SelectedItem = "parcels"
            frm.cmbDestColumn.SelectedItem = "cx"
            frm.txtValue.Text = "CentroidX()"
            Click(frm.cmdApply)
            ' Three decimal places of tolerance on a centroid computed from 1200 vertices.
            Assert.Equal(1000.0, CDbl(objTables("parcels").Feature("Z1").DataRow("cx")), 3)
        End Sub

        ''' <summary>
        ''' DistanceFromFeature then DistanceToFeature over a symbol (neither point, line nor polygon)
        ''' drawn from a node to another symbol: the symbol's end and the other symbol count as the
        ''' origin, and neither the symbol nor the node moves.
        ''' </summary>
        <Fact>
        Public Sub FieldCalculator_DistancesOfASymbol_MoveNoFeature()
            Table("nodes", enumFeatureType.Point)
            Add("nodes", "N1", 30, 40)
            Table("signs", enumFeatureType.Symbol, "distance", GetType(Double))
            For Each s In {Tuple.Create("S1", 60.0, 80.0), Tuple.Create("S2", 3.0, 4.0)}
                ' Symbols are built here with a POINT graphic object directly, since Add picks the
                ' object from the table's feature type.
                objTables("signs").FeatureAdd(objFactory.GetNewFeature(objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, {New unEdPoint(s.Item2, s.Item3, 0)}.ToList), objTables("signs").Features.Count, s.Item1))
            Next
            objTables("signs").Feature("S1").FromConnection = objFactory.GetNewFeatureConnection("nodes", "N1")
            ' S1 is drawn from node N1 to symbol S2, so both connection functions have a feature
            ' to follow.
            objTables("signs").Feature("S1").ToConnection = objFactory.GetNewFeatureConnection("signs", "S2")
            Dim frm As New unEdFrmFieldCalculator
            Assert.True(frm.SetAndPrepareDialogForDisplaying(True))
            opened.Add(frm)
            frm.Show()
            frm.cmbDestTable.SelectedItem = "signs"
            frm.cmbDestColumn.SelectedItem = "distance"
            frm.txtValue.Text = "DistanceFromFeature() + DistanceToFeature()"
            Click(frm.cmdApply)
            ' N1 at (30, 40) lies 50 from the origin, and S1 at (60, 80) lies 50 from N1; the sum
            ' expected is 50.
            Assert.Equal(50.0, objTables("signs").Feature("S1").DataRow("distance"))
            For Each f In {objTables("signs").Feature("S1"), objTables("nodes").Feature("N1")}
                ' A first vertex still off x 0 shows that neither S1 nor N1 was moved to the
                ' origin by the calculation.
                Assert.NotEqual(0.0, f.GraphicObject.Vertexes(0).X)
            Next
        End Sub

        <Fact>
        Public Sub MultipleDataEdit_FillsTheColumnOfTheSelectedRecords()
            Table("pipes", enumFeatureType.Edge, "material", GetType(String))
            Add("pipes", "P1", 0, 0, 1, 1).Selected = True
            Add("pipes", "P2", 1, 1, 2, 2)
            Dim frm = Shown(Of unEdFrmMultiEdit)()
            frm.cbSystemTablesOnly.Checked = False
            frm.cmbTable.SelectedItem = "pipes"
            frm.cmbColumn.SelectedItem = "material"
            frm.txtValue.Text = "PVC"
            ' Transfer adds the column and value pair to the list that Apply then writes to the
            ' selected records.
            Click(frm.btnTransfer)
            Click(frm.cmdApply)
            ' P2 is not selected and keeps its null, which ToString turns into "".
            Assert.Equal({"PVC", ""}, objTables("pipes").Features.Select(Function(f) f.DataRow("material").ToString))
        End Sub

        <Fact>
        Public Sub MultipleDataEdit_StoresTheCodeOfTheValueChosenFromACodeList()
            Table("pipes", enumFeatureType.Edge, "material", GetType(Integer))
            Add("pipes", "P1", 0, 0, 1, 1).Selected = True
            Table("materials", enumFeatureType.ftNonSpatial, "name", GetType(String), "code", GetType(Integer))
            ' The code list holds PVC with code 7 and steel with code 9.
            For Each material In {("PVC", 7), ("steel", 9)}
                Dim row As DataRow = objTables("materials").DataTable.NewRow
                row("name") = material.Item1
                row("code") = material.Item2
                objTables("materials").DataTable.Rows.Add(row)
            Next
            ' The relation makes the material column show names from the code list while storing
            ' its codes.
            objDataRelations.Add(New structDataRelations With {.src_table = "pipes", .src_column = "material", .rel_table = "materials", .rel_column = "code", .show_column = "name"})
            Dim frm = Shown(Of unEdFrmMultiEdit)()
            frm.cbSystemTablesOnly.Checked = False
            frm.cmbTable.SelectedItem = "pipes"
            frm.cmbColumn.SelectedItem = "material"
            ' The second value offered is picked. The assertion expects steel's code 9 to be
            ' stored, not the shown name.
            frm.cmbValue.SelectedIndex = 1
            Click(frm.btnTransfer)
            Click(frm.cmdApply)
            Assert.Equal(9, objTables("pipes").Feature("P1").DataRow("material"))
        End Sub

        <Fact>
        Public Sub PolylineEditor_KeepsAnAngleLeftAsShown_AndTheHeightOfATurnedEnd()
            Table("pipes", enumFeatureType.Edge)
            Dim pipe As IFeature = Add("pipes", "P1", 0, 0, -10, -7)
            Dim vertexes As List(Of unEdPoint) = pipe.GraphicObject.Vertexes
            vertexes(1).Z = 250
            ' The list is assigned back so the change goes through the Vertexes setter.
            pipe.GraphicObject.Vertexes = vertexes
            ' FeatureIndex 0 is P1, the first feature added.
            Dim frm As New unEdFrmPolylineEdit With {.TableName = "pipes", .FeatureIndex = 0}
            opened.Add(frm)
            frm.Show()
            frm.rbAttrib.Checked = True
            ' the first segment points south-west; its angle and length are applied as shown
            frm.cmdApply.PerformClick()
            ' The vertex is read anew on each call, so each assertion sees the feature as it
            ' stands after the latest Apply.
            Dim lastVertex = Function() objTables("pipes").Feature("P1").GraphicObject.Vertex(1)
            ' Applying the angle and length as shown leaves the end at (-10, -7) and keeps its
            ' height 250.
            Assert.Equal({-10.0, -7.0, 250.0}, {lastVertex().X, lastVertex().Y, lastVertex().Z})
            ' Turning the first segment to 90 moves the end off x -10, but the height 250 must
            ' stay.
            frm.nudAngle.Value = 90
            frm.cmdApply.PerformClick()
            Assert.Equal(250.0, lastVertex().Z)
            Assert.NotEqual(-10.0, lastVertex().X)
        End Sub

        <Fact>
        Public Sub SubTypes_TheFirstNewSubTypeOfAnEmptyCodeListGetsCodeOne()
            Table("pipes", enumFeatureType.Edge)
            ' The code list starts empty; its STYLE column holds bytes.
            Table("pipe_types", enumFeatureType.ftNonSpatial, "code", GetType(Integer), "name", GetType(String), "STYLE", GetType(Byte()))
            ' The relation ties the pipes' SUB_TYPE column to the code list, which is what the
            ' subtype form edits.
            objDataRelations.Add(New structDataRelations With {.src_table = "pipes", .src_column = "SUB_TYPE", .rel_table = "pipe_types", .rel_column = "code", .show_column = "name"})
            Using frm As New unEdFrmSubTypeEdit With {.FeatureTable = "pipes"}
                frm.ctxNew.PerformClick()
                ' With no code yet in the list, the first new subtype gets code 1.
                Assert.Equal({1}, objTables("pipe_types").DataTable.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("code"))))
                Assert.Equal(1, frm.lstList.Items.Count)
            End Using
        End Sub

        <Fact>
        Public Sub AttributeSynchronizationByFile_CopiesColumnsBetweenProjectTables()
            Table("survey", enumFeatureType.Point, "name", GetType(String), "level", GetType(Double))
            Add("survey", "S1", 0, 0).DataRow("name") = "N2"
            objTables("survey").Feature("S1").DataRow("level") = 249.5
            Table("nodes", enumFeatureType.Point, "level", GetType(Double))
            Add("nodes", "N1", 0, 0)
            Add("nodes", "N2", 5, 5)
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_synchronization.xml")
            ' The join maps the source's name column to the target's UNEDID id, so S1 with name
            ' "N2" matches node N2.
            IO.File.WriteAllText(file, "<data_synchronization><source_dataset type=""0""/><target_dataset type=""0""/><synchronization>" &
                                 "<tables source=""survey"" target=""nodes""/><join_by_columns source=""name"" target=""UNEDID"" is_string=""True""/>" &
                                 "<columns source=""level"" target=""level"" is_string=""False""/></synchronization></data_synchronization>")
            unEdFeatures.AttributeSynchronizationByFile(file, mainForm)
            ' N1 has no match and keeps its null; N2 takes 249.5.
            Assert.Equal({"", "249.5"}, objTables("nodes").Features.Select(Function(f) f.DataRow("level").ToString))
        End Sub

        <Fact>
        Public Sub DataTransferByFile_CreatesFeaturesWithTheirValuesAndCases()
            Table("survey", enumFeatureType.Point, "kind", GetType(String))
            Add("survey", "S1", 1, 2).DataRow("kind") = "MH"
            Add("survey", "S2", 3, 4).DataRow("kind") = "GU"
            Table("nodes", enumFeatureType.Point, "type", GetType(String), "owner", GetType(String))
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_transfer.xml")
            ' The selection takes only S1 (kind MH). The type column maps MH to manhole through a
            ' case, and owner takes the fixed value city.
            IO.File.WriteAllText(file, "<data_transfer><table target=""nodes"" source=""survey"" selection=""kind='MH'"">" &
                                 "<column target=""type"" source=""kind""><case source=""MH"" target=""manhole""/></column>" &
                                 "<column target=""owner"" source=""kind"" value=""city""/></table></data_transfer>")
            unEdFeatures.DataTransferByFile(file, mainForm)
            Dim node As IFeature = objTables("nodes").Features.Single
            Assert.Equal({"manhole", "city"}, {node.DataRow("type"), node.DataRow("owner")})
            ' The single node sits at S1's (1, 2), whose coordinates sum to 3.
            Assert.Equal(3.0, node.GraphicObject.Vertex(0).X + node.GraphicObject.Vertex(0).Y)
        End Sub

        <Fact>
        Public Sub ProjectExplorer_OpensTheTableStructure_AndRelatesToACodeList()
            Table("pipes", enumFeatureType.Edge, "material", GetType(String))
            Table("materials", enumFeatureType.ftNonSpatial, "code", GetType(String))
            Dim columns As unEdFrmTableEdit = StructureOf("pipes")
            ' Hidden rows and the new-row placeholder are skipped, so only the user column
            ' "material" remains; the first cell holds the column name.
            Assert.Equal({"material"}, columns.DataGrid.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Visible AndAlso Not r.IsNewRow).Select(Function(r) r.Cells(0).Value))
            Dim relation As New unEdFrmDataRelation With {.TableName = "pipes"}
            ' The relation form offers the non-spatial "materials" table as a code list.
            Assert.Contains("materials", relation.cmbRelTable.Items.Cast(Of String))
        End Sub

        <Fact>
        Public Sub SplitTable_GivesEachValueATableWithAllColumns()
            Table("wells", enumFeatureType.Point, "kind", GetType(String), "yield", GetType(Double))
            Add("wells", "W1", 0, 0).DataRow("kind") = "deep"
            Add("wells", "W2", 5, 5).DataRow("kind") = "flat"
            objTables("wells").Feature("W1").DataRow("yield") = 2.5
            ' AdditionalName names the table to split.
            Dim frm As New unEdFrmTableDataset With {.WhatToCreate = 5, .AdditionalName = "wells"}
            opened.Add(frm)
            frm.Show()
            frm.cbTableDataset.SelectedItem = "kind"
            Click(frm.cmdOK)
            ' Each value of "kind" gets a table of its own name. W1's yield 2.5 reaching "deep"
            ' shows that columns other than the split one are copied.
            Assert.Equal(2.5, objTables("deep").Feature("W1").DataRow("yield"))
            Assert.Equal({"flat"}, objTables("flat").Features.Select(Function(f) f.DataRow("kind")))
        End Sub

        <Fact>
        Public Sub TableStructure_LoadsASavedStructure_MovesAColumnUp_AndOpensTheRowMenu()
            Table("wells", enumFeatureType.Point, "yield", GetType(Double), "kind", GetType(String))
            Table("pumps", enumFeatureType.Point, "power", GetType(Double))
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_structure.xml")
            ' The structure of wells (yield, kind) is saved to the file that the menu item below
            ' loads into pumps.
            SaveStructureDefinitionFile(file, objTables("wells").DataTable.Columns)
            Dim pumps As unEdFrmTableEdit = StructureOf("pumps")
            ClickWithFile(pumps.miStructureNewColumnXML, file)
            ' The loaded columns are appended after pumps' own "power".
            Assert.Equal({"power", "yield", "kind"}, Names(objTables("pumps").DataTable.Columns))
            ' A grid row is found by the column name in its first cell.
            Dim row = Function(name As String) pumps.DataGrid.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(0).Value.Equals(name))
            pumps.DataGrid.ClearSelection()
            row("kind").Selected = True
            pumps.ctxStructureMoveUp.PerformClick()
            Assert.Equal({"power", "kind", "yield"}, Names(objTables("pumps").DataTable.Columns))
            ' the first visible column does not change places with the hidden system columns above it
            pumps.DataGrid.ClearSelection()
            row("power").Selected = True
            pumps.ctxStructureMoveUp.PerformClick()
            ' "power" stays at the first position after the system columns.
            Assert.Equal("power", objTables("pumps").DataTable.Columns(unEdSystemColumns.Length).ColumnName)
            ' a right click on the row header of the selected column opens the row menu
            pumps.DataGrid.ClearSelection()
            row("power").Selected = True
            ' A column index of -1 makes the event a row-header click.
            pumps.GetType.GetMethod("DataGrid_RowHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pumps, {pumps.DataGrid, New DataGridViewCellMouseEventArgs(-1, row("power").Index, 5, 5, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))})
            Assert.True(pumps.ctxStructureColumnMenu.Visible)
        End Sub

        <Fact>
        Public Sub ErrorPaths_AnEmptyExpressionChangesNothing_AndTablesWithoutTheGeometryAreNotOffered()
            Table("pipes", enumFeatureType.Edge, "area", GetType(Double))
            Add("pipes", "P1", 0, 0, 30, 40).DataRow("area") = 7.0
            Table("wells", enumFeatureType.Point)
            Dim calculator As New unEdFrmFieldCalculator
            ' The blank-expression case needs the same preparation as the other calculator checks.
            calculator.SetAndPrepareDialogForDisplaying(True)
            opened.Add(calculator)
            calculator.Show()
            calculator.cmbDestTable.SelectedItem = "pipes"
            calculator.cmbDestColumn.SelectedItem = "area"
            calculator.txtValue.Text = "  "
            ' A blank expression is turned away without any message box, so Click returns Nothing
            ' and the area keeps 7.
            Assert.Null(Click(calculator.cmdApply))
            Assert.Equal(7.0, objTables("pipes").Feature("P1").DataRow("area"))
            ' clip, duplicities and zonal statistics need lines or polygons; no point table is offered
            Assert.Equal({"pipes"}, Shown(Of unEdFrmTopologyOverlay)().cmbSourceTable.Items.Cast(Of String))
            Assert.Equal({"pipes"}, Shown(Of unEdFrmDuplicity)().cbTable.Items.Cast(Of String))
            Dim zonal = Shown(Of unEdFrmZonalStatistic)()
            ' With no polygon table in the project, zonal statistics has no target to offer.
            Assert.Empty(zonal.cbTargetTable.Items)
            Click(zonal.cmdApply)
            ' Applying with no target creates no result table, so only pipes and wells exist.
            Assert.Equal(2, objTables.Count)
        End Sub

        <Fact>
        Public Sub JoinTables_ByAttribute_JoinsNoFeatureWithoutAKey()
            Table("nodes", enumFeatureType.Point, "name", GetType(String), "level", GetType(Double))
            Add("nodes", "N1", 0, 0)
            Add("nodes", "N2", 5, 5).DataRow("name") = "A"
            Table("survey", enumFeatureType.Point, "name", GetType(String), "level", GetType(Double))
            ' S1 has a level but no name, and N1 has no name either. Two empty keys must not join,
            ' so N1 stays empty.
            Add("survey", "S1", 9, 9).DataRow("level") = 1.0
            Add("survey", "S2", 7, 7).DataRow("name") = "A"
            objTables("survey").Feature("S2").DataRow("level") = 2.0
            Dim frm = Shown(Of unEdFrmJoin)()
            frm.cbTargetTable.SelectedItem = "nodes"
            frm.cbConnectedTable.SelectedItem = "survey"
            frm.rbJoinByAttribute.Checked = True
            frm.cbTargetJoinColumn.SelectedItem = "name"
            frm.cbConnectedJoinColumn.SelectedItem = "name"
            frm.cbTargetFillColumn.SelectedItem = "level"
            Click(frm.cmdApply)
            ' Only N2 and S2 share the key "A", so N2 alone gets level 2 and is selected.
            Assert.Equal({"", "2"}, objTables("nodes").Features.Select(Function(f) f.DataRow("level").ToString))
            Assert.Equal({"N2"}, Selected("nodes"))
        End Sub

        <Fact>
        Public Sub DataRelations_OfOneCodeList_AreEachSavedOnceWithTheirOwnColumns()
            Table("pipes", enumFeatureType.Edge, "material", GetType(String), "owner", GetType(String))
            Table("materials", enumFeatureType.ftNonSpatial, "code", GetType(String), "name", GetType(String))
            ' Two relations to the same code list from different columns, each with its own show
            ' and order columns.
            objDataRelations.Add(New structDataRelations With {.src_table = "pipes", .src_column = "material", .rel_table = "materials", .rel_column = "code", .show_column = "name", .order_column = "name"})
            objDataRelations.Add(New structDataRelations With {.src_table = "pipes", .src_column = "owner", .rel_table = "materials", .rel_column = "code", .show_column = "code", .order_column = "code"})
            Dim frm As New unEdFrmDataRelation With {.TableName = "pipes"}
            opened.Add(frm)
            frm.Show()
            frm.lstList.SelectedIndex = 1
            ' The second relation loads its own show column "code", not the first relation's
            ' "name".
            Assert.Equal("code", frm.cmbShowColumn.SelectedItem)
            frm.cmbOrderColumn.SelectedItem = "name"
            ' The Apply asks a question, which Click answers with Yes.
            Click(frm.cmdApply, DialogResult.Yes)
            frm.lstList.SelectedIndex = 0
            ' Selecting another pair and then coming back reloads the second relation from the
            ' stored list before it is applied again.
            frm.lstList.SelectedIndex = 1
            Click(frm.cmdApply, DialogResult.Yes)
            ' Exactly two entries remain, one per relation, and both now order by name.
            Assert.Equal({"name", "name"}, objDataRelations.Select(Function(r) r.order_column))
        End Sub

        <Fact>
        Public Sub LabelDefinitions_RenamingATargetTable_KeepsTheOtherDefinitionsAndTables()
            Table("wells", enumFeatureType.Point)
            For Each target In {"wells_names", "wells_depths"}
                Table(target, enumFeatureType.enumText)
                ' Both definitions read from wells, each writing into its own text table.
                objLabelDefinition.Add(New structLabelDef With {.description = target, .source_table = "wells", .target_table = target,
                                                               .target_value = "[UNEDID]", .Font = New Global.sellaTia.Style.clsFont With {.Name = "Arial", .Size = 3.5}})
            Next
            Dim frm As New unEdFrmLabelDef
            frm.SetTableName("wells")
            opened.Add(frm)
            frm.Show()
            frm.txtExisting.Text = "wells_ids"
            frm.mnuSave.PerformClick()
            ' After the save the list still holds both definitions.
            Assert.Equal(2, frm.lstList.Items.Count)
            ' renamed onto the table of the other definition, the old table stays
            frm.txtExisting.Text = "wells_depths"
            frm.mnuSave.PerformClick()
            ' The table left by the first rename, "wells_ids", is kept when a target is renamed
            ' onto the other definition's table.
            Assert.True(objTables.ContainsKey("wells_ids"))
        End Sub

        <Fact>
        Public Sub TableStructure_ChangingTheType_CopiesTheValuesThatConvert_AndSetsTheNewDefault()
            Table("wells", enumFeatureType.Point, "depth", GetType(String))
            ' 3000000000 is above Int32.MaxValue (2147483647), so it cannot be converted; "7" can.
            Add("wells", "W1", 0, 0).DataRow("depth") = "3000000000"
            Add("wells", "W2", 5, 5).DataRow("depth") = "7"
            Dim frm As New unEdFrmColumnStructure With {.TableName = "wells", .FieldName = "depth"}
            Assert.True(frm.PrepareDialogForDisplaying())
            opened.Add(frm)
            frm.Show()
            frm.cmbAdjDataType.SelectedItem = "System.Int32"
            frm.txtAdjDefaultValue.Text = "0"
            frm.cmdApply.PerformClick()
            ' The value that failed to convert becomes null, shown as "", and W2 keeps 7.
            Assert.Equal({"", "7"}, objTables("wells").Features.Select(Function(f) f.DataRow("depth").ToString))
            ' The new default takes the typed 0 as an Int32.
            Assert.Equal(0, objTables("wells").DataTable.Columns("depth").DefaultValue)
        End Sub

        <Fact>
        Public Sub TableStructure_ADefaultTypedWithADecimalComma_IsReadAsADecimal_UnderAnEnglishCulture()
            Table("wells", enumFeatureType.Point, "depth", GetType(Double))
            Dim frm As New unEdFrmColumnStructure With {.TableName = "wells", .FieldName = "depth"}
            Assert.True(frm.PrepareDialogForDisplaying())
            opened.Add(frm)
            frm.Show()
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' The culture is switched only around the Apply and restored in Finally, so later
            ' tests run under the usual culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                frm.txtAdjDefaultValue.Text = "0,5"
                frm.cmdApply.PerformClick()
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            ' "0,5" is half a metre, not 5 read with "," as the thousands separator.
            Assert.Equal(0.5, objTables("wells").DataTable.Columns("depth").DefaultValue)
        End Sub

        <Fact>
        Public Sub DataTransfer_ACaseListSavedAfterAnotherPairIsSelected_GoesToThePairItWasOpenedFor()
            Table("survey", enumFeatureType.Point, "kind", GetType(String))
            Add("survey", "S1", 1, 2).DataRow("kind") = "MH"
            Table("nodes", enumFeatureType.Point, "type", GetType(String), "owner", GetType(String))
            Dim frm As New unEdFrmDataToFeature
            Assert.True(frm.PrepareDialogForDisplaying())
            opened.Add(frm)
            frm.Show()
            frm.cmbSourceTable.SelectedItem = "survey"
            frm.cmbTargetTable.SelectedItem = "nodes"
            frm.cmbSourceColumn.SelectedItem = "kind"
            frm.chkSelectedOnly.Checked = False
            ' Two transfer pairs from the same source column: kind to type, then kind to owner.
            For Each target In {"type", "owner"}
                frm.cmbTargetColumn.SelectedItem = target
                frm.btnTransfer.PerformClick()
            Next
            frm.lstDataFlowDef.SelectedIndex = 0
            frm.ctxMenuCase.PerformClick()
            ' The case editor opened by the menu item is the last grid editor open.
            Dim editor As unEdFrmGridEdit = Application.OpenForms.OfType(Of unEdFrmGridEdit).Last
            ' The row reads target "manhole" for source "MH".
            editor.DataGrid.Rows.Add("manhole", "MH")
            ' A different pair is selected while the editor is still open, before OK.
            frm.lstDataFlowDef.SelectedIndex = 1
            editor.cmdOK.PerformClick()
            Click(frm.cmdApply)
            Dim node As IFeature = objTables("nodes").Features.Single
            ' The case list lands on the type pair it was opened for; owner takes the plain value
            ' MH.
            Assert.Equal({"manhole", "MH"}, {node.DataRow("type"), node.DataRow("owner")})
        End Sub


        <Fact>
        Public Sub ListDialog_ClearingTheFilter_OffersEveryColumnAgain()
            Table("pipes", enumFeatureType.Edge, "material", GetType(String))
            Dim frm As New unEdFrmList
            frm.ListAllFields("pipes")
            opened.Add(frm)
            frm.Show()
            frm.txtFilter.Text = "mat*"
            ' The wildcard filter "mat*" leaves only "material".
            Assert.Equal({"material"}, frm.lstList.Items.Cast(Of String))
            ' An unclosed bracket is typed between the two filters, and clearing the filter
            ' afterwards must still list every column.
            frm.txtFilter.Text = "["
            frm.txtFilter.Text = ""
            ' The list offers every column except those holding bytes.
            Assert.Equal(objTables("pipes").DataTable.Columns.Cast(Of DataColumn).Count(Function(c) c.DataType IsNot GetType(Byte())), frm.lstList.Items.Count)
        End Sub

        ''' <summary>
        ''' Data to features: the features made from a region table keep their geometry in the saved project.
        ''' </summary>
        <Fact>
        Public Sub DataToFeatures_KeepTheirGeometryInTheSavedProject()
            Table("parcels", enumFeatureType.Region)
            Square("parcels", "R1", 0, 0, 10)
            Table("zones", enumFeatureType.Region)
            Dim frm As New unEdFrmDataToFeature
            opened.Add(frm)
            frm.PrepareDialogForDisplaying()
            frm.Show()
            frm.cmbSourceTable.SelectedItem = "parcels"
            frm.cmbTargetTable.SelectedItem = "zones"
            frm.chkSelectedOnly.Checked = False
            frm.cmdApply.PerformClick()
            ' A fresh project file name from a Guid in "N" format (32 hex digits) keeps runs from
            ' colliding in the temp folder.
            ApplicationInfo.ProjectName = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_data_to_features_" & Guid.NewGuid.ToString("N") & ".h4db")
            Try
                unEdDataSQLite.SaveSQLiteDataFile()
                ' The project is cleared between save and load, so the extents asserted come only
                ' from the file.
                NullProjectObjects()
                unEdDataSQLite.LoadSQLiteDataFile(ApplicationInfo.ProjectName)
                Dim zone As IExtends = objTables("zones").Features.Single.GraphicObject.Extends
                ' The copied region keeps the 0..10 square of R1.
                Assert.Equal(New Double() {0, 0, 10, 10}, {zone.Xmin, zone.Ymin, zone.Xmax, zone.Ymax})
            Finally
                ' The temporary project file is deleted whether or not the assertion passes.
                IO.File.Delete(ApplicationInfo.ProjectName)
            End Try
        End Sub

    End Class

End Namespace
