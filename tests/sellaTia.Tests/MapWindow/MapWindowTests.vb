Imports System.Data
Imports System.Windows.Forms
Imports sellaTia.TypeLib

Namespace MapWindow

    ''' <summary>
    ''' A map window as the main window opens it (Windows > New map window), showing a project built
    ''' in code: nodes N1-N3 joined by the pipes P1 and P2, a pipe P4 that crosses P2, and two areas
    ''' with a kind. The tools are clicked and the map is clicked as the window hands its clicks on to
    ''' its canvas.
    ''' </summary>
    Public Class MapWindowTests


        ''' <summary>
        ''' Shared, so the one loaded main window is taken once for the class. xUnit makes a new
        ''' instance for each test, so the constructor runs again every time.
        ''' </summary>
        Private Shared ReadOnly main As unEdMDIForm = MainWindow.Form()
        ''' <summary>
        ''' The newest map window, opened by the constructor. The windows of earlier tests stay in
        ''' the dock panel.
        ''' </summary>
        Private ReadOnly plan As unEdFrmPlan
        ''' <summary>
        ''' The map model's canvas for that window, found by the window's PlanName. ClickAt,
        ''' SetLayer and the pixel checks all convert through its ZoomRect, MarginXY and ScaleRate.
        ''' </summary>
        Private ReadOnly canvas As unEdCanvas

        ''' <summary>
        ''' Flat x,y pairs become vertices with z 0. A BOX takes only two corners, as A2 does with
        ''' (80,100) and (140,130).
        ''' </summary>
        Private Shared Sub Add(table As String, type As enumGraphicObjectType, id As String, ParamArray xy() As Double)
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            Dim f As IFeature = New clsFeature(New clsGraphicObject(type, points), 0, id)
            objTables(table).FeatureAdd(f)
        End Sub

        ''' <summary>
        ''' Every test gets the same project: it is rebuilt from NullProjectObjects on, and then a
        ''' new map window is opened for it.
        ''' </summary>
        Public Sub New()
            NullProjectObjects()
            For Each t In {Tuple.Create("nodes", enumFeatureType.Point), Tuple.Create("pipes", enumFeatureType.Edge), Tuple.Create("areas", enumFeatureType.Region)}
                CreateNewTable(t.Item1, "unassigned", t.Item2, t.Item1)
            Next
            ' The kind column is added before the areas get their rows, so A1 and A2 can take a
            ' value further down.
            objTables("areas").ColumnAdd(New DataColumn("kind", GetType(String)))
            Add("nodes", enumGraphicObjectType.POINT, "N1", 0, 0)
            Add("nodes", enumGraphicObjectType.POINT, "N2", 60, 30)
            Add("nodes", enumGraphicObjectType.POINT, "N3", 100, 80)
            Add("pipes", enumGraphicObjectType.UsekObjekt, "P1", 0, 0, 60, 30)
            Add("pipes", enumGraphicObjectType.UsekObjekt, "P2", 60, 30, 100, 80)
            ' P4 runs from (40,70) to (100,20) and crosses P2. This crossing is the cut point the
            ' trim tool uses.
            Add("pipes", enumGraphicObjectType.UsekObjekt, "P4", 40, 70, 100, 20)
            ' A1 is a four-corner polygon covering 10..60 x 100..130. A2 is a box covering 80..140
            ' x 100..130, above every pipe and node.
            Add("areas", enumGraphicObjectType.enumPolygon, "A1", 10, 100, 60, 100, 60, 130, 10, 130)
            Add("areas", enumGraphicObjectType.BOX, "A2", 80, 100, 140, 130)
            objTables("areas").Feature("A1").DataRow("kind") = "meadow"
            objTables("areas").Feature("A2").DataRow("kind") = "forest"
            unEdHistory.IsReSetingHistory = False

            main.CreateNewPlanWindow()
            ' Last is used because earlier tests leave their map windows open in the same dock
            ' panel.
            plan = main.dockPanel.Documents.OfType(Of unEdFrmPlan)().Last
            canvas = objPlans(plan.PlanName).Canvas
            ' Each layer goes in by its table name. canvas.Tables then holds these entries, which
            ' SetLayer searches by name.
            For Each name As String In {"areas", "pipes", "nodes"}
                plan.TableAdd(name)
            Next
            ' Each test starts with the view fitted to all three tables. The map points the tests
            ' click and sample are therefore inside the picture.
            plan.PublicZoomAll()
        End Sub

        ''' <summary>
        ''' A click of the given button at a map point, handed to the canvas as the map window does.
        ''' </summary>
        Private Sub ClickAt(x As Double, y As Double, Optional button As MouseButtons = MouseButtons.Left)
            Dim p As Point
            ' The conversion goes through the current zoom, so the same map point is hit whatever
            ' the view is.
            unEdGraphicObject.RecalculateUnitsToPixels(x, y, p.X, p.Y, canvas.ZoomRect, canvas.MarginXY, canvas.ScaleRate)
            ' Only MouseUp is sent. It goes through plan.picPic and plan.info, as the window
            ' passes its own clicks on.
            canvas.MouseUp(plan.picPic, New MouseEventArgs(button, 1, p.X, p.Y, 0), plan.info)
        End Sub

        ''' <summary>
        ''' Shows or hides a layer and sets its thematic map, as a click in the layer list does.
        ''' </summary>
        Private Sub SetLayer(name As String, show As Boolean, Optional thematic_map As String = "")
            Dim tables As List(Of structCanvasTable) = canvas.Tables
            ' A name that is not in the list gives -1, and tables(-1) then throws.
            Dim i As Integer = tables.FindIndex(Function(t) t.Name = name)
            Dim layer As structCanvasTable = tables(i)
            layer.Show = show
            layer.ThematicMapName = thematic_map
            ' The entry is read out, changed and stored back, and the list is assigned to Tables
            ' again. A change made to layer alone would not reach the canvas if the entry is a
            ' value type.
            tables(i) = layer
            canvas.Tables = tables
        End Sub

        Private Shared Function Vertexes(table As String, id As String) As Double()
            ' For example, P4 gives {40, 70, 100, 20}. Rounding to two decimals lets a computed
            ' cut point such as 71.2 compare exactly.
            Return objTables(table).Feature(id).GraphicObject.Vertexes.SelectMany(Function(v) {Math.Round(v.X, 2), Math.Round(v.Y, 2)}).ToArray
        End Function

        <Fact>
        Public Sub ZoomAll_ShowsTheUnionOfTheShownTables_AndLeavesTheViewWhenNothingIsShown()
            ' the union of the tables' extents (points have a small box), widened on one axis to the
            ' window's shape, in hundredths
            Dim ext As New clsExtends
            For Each name As String In {"areas", "pipes", "nodes"}
                ext.Enlarge(objTables(name).Extends)
            Next
            Dim r As Rectangle = canvas.ZoomRect
            ' ZoomRect is in hundredths of map units, so 50 * (min + max) is the centre times 100.
            ' The union runs over about x 0..140 and y 0..130, which puts the centre near (7000,
            ' 6500).
            Assert.InRange((r.Left + r.Right) / 2 - 50 * (ext.Xmin + ext.Xmax), -1, 1)
            Assert.InRange((r.Top + r.Bottom) / 2 - 50 * (ext.Ymin + ext.Ymax), -1, 1)
            ' Top - Bottom is positive, so Top is the higher edge. One axis must fit its extent to
            ' within 2 hundredths.
            Assert.InRange(Math.Min(r.Right - r.Left - 100 * (ext.Xmax - ext.Xmin), r.Top - r.Bottom - 100 * (ext.Ymax - ext.Ymin)), -2, 2)
            ' The other axis may only be wider than its extent, never narrower.
            Assert.True(r.Right - r.Left >= 100 * (ext.Xmax - ext.Xmin) - 2 AndAlso r.Top - r.Bottom >= 100 * (ext.Ymax - ext.Ymin) - 2)

            For Each name As String In {"areas", "pipes", "nodes"}
                SetLayer(name, False)
            Next
            ' With every layer hidden, the view is set to -5..5 map units.
            canvas.ZoomRect = Rectangle.FromLTRB(-500, 500, 500, -500)
            plan.toolZoomAll.PerformClick()
            ' ZoomAll must leave that view alone: the centre stays 0 and Right stays 500. Fitting
            ' to the tables would move Right out to about 14000.
            Assert.Equal(0, (canvas.ZoomRect.Left + canvas.ZoomRect.Right) \ 2)
            Assert.True(canvas.ZoomRect.Right < 1000)
        End Sub

        <Fact>
        Public Sub SelectByPolygon_SelectsTheFeaturesWhollyInside()
            plan.toolSelectionByPolygon.PerformClick()
            ' The four corners span 5..70 x 95..135. That polygon holds A1 (10..60 x 100..130)
            ' whole, while A2 starts at x 80 and every pipe lies below y 95.
            For Each xy In {({5.0, 95.0}), ({70.0, 95.0}), ({70.0, 135.0}), ({5.0, 135.0})}
                ClickAt(xy(0), xy(1))
            Next
            ' A right click ends the polygon.
            ClickAt(0, 0, MouseButtons.Right)
            Assert.Equal({"A1"}, objTables("areas").GetSelectedFeatures.Select(Function(f) f.sellaTiaID))
            Assert.Empty(objTables("pipes").GetSelectedFeatures)
        End Sub

        <Fact>
        Public Sub EditTools_AddAndDeleteAVertex_TrimALineAtAnother_AndLeaveAHiddenTableAlone()
            plan.toolEdit.PerformClick()
            ' The tool's table list is a combo box, so the table is chosen by the index of its
            ' name.
            plan.toolTable.SelectedIndex = plan.toolTable.Items.IndexOf("pipes")
            ' (20,10) lies on P1, where y = x / 2 from (0,0) to (60,30), so the click picks P1 for
            ' editing.
            ClickAt(20, 10)
            Dim p As Point
            ' (30,15) is P1's midpoint. Inserting there and saving gives P1 three vertices.
            unEdGraphicObject.RecalculateUnitsToPixels(30, 15, p.X, p.Y, canvas.ZoomRect, canvas.MarginXY, canvas.ScaleRate)
            canvas.EditInsertPoint(plan.picPic, p)
            canvas.EditSave()
            Assert.Equal(3, objTables("pipes").Feature("P1").GraphicObject.NumberOfVertexes)
            ' Deleting the vertex at the same pixel, and saving, leaves only P1's two ends.
            canvas.EditDeletePoint(plan.picPic, p)
            canvas.EditSave()
            Assert.Equal({0.0, 0, 60, 30}, Vertexes("pipes", "P1"))

            ' P4 from (40,70) to (100,20) is clicked near its start and trimmed where it crosses P2
            plan.toolSpecEditLineTrim.PerformClick()
            ' (45,65.83) lies on P4 about a twelfth of the way from its start, so P4 is the line
            ' that is cut.
            ClickAt(45, 65.83)
            ' (90,67.5) lies on P2 three quarters of the way along, so P2 is the cutting line.
            ClickAt(90, 67.5)
            ' The lines cross where 40+60t = 60+40s and 70-50t = 30+50s. That gives t = 0.52, at
            ' (71.2, 44), and the part from P4's start is kept.
            Assert.Equal({40.0, 70, 71.2, 44}, Vertexes("pipes", "P4"))

            ' a hidden table is neither offered for editing nor picked by a click
            SetLayer("pipes", False)
            ' Clicking the tool again builds its table list anew, after the pipes layer was
            ' hidden.
            plan.toolEdit.PerformClick()
            Assert.DoesNotContain("pipes", plan.toolTable.Items.Cast(Of String))
            ' (80,55) is P2's midpoint and would pick P2 if the layer were shown. -1 means nothing
            ' is being edited.
            ClickAt(80, 55)
            Assert.Equal(-1, canvas.GetEditedObjectIndex)
        End Sub

        ''' <summary>
        ''' Deleting only clears Enabled, so undo and redo switch the flag on the same feature P2.
        ''' </summary>
        <Fact>
        Public Sub DeletedFeature_IsRestoredByUndo_AndDeletedAgainByRedo()
            plan.toolDelete.PerformClick()
            plan.toolTable.SelectedIndex = plan.toolTable.Items.IndexOf("pipes")
            ' (80,55) is P2's midpoint, so the delete tool, working on pipes, takes P2.
            ClickAt(80, 55)
            Assert.False(objTables("pipes").Feature("P2").Enabled)
            ' the Edit menu of the main window that the program finds, which the records enable
            Dim edit_menu As unEdMDIForm = CType(Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            edit_menu.mnuEditUndo.PerformClick()
            Assert.True(objTables("pipes").Feature("P2").Enabled)
            edit_menu.mnuEditRedo.PerformClick()
            Assert.False(objTables("pipes").Feature("P2").Enabled)
            ' a history cleared, as with the project: a new delete is the only edit left to undo
            unEdHistory.Clear()
            ' The delete tool is still active on pipes, and (30,15) is P1's midpoint.
            ClickAt(30, 15)
            Assert.False(objTables("pipes").Feature("P1").Enabled)
            edit_menu.mnuEditUndo.PerformClick()
            Assert.True(objTables("pipes").Feature("P1").Enabled)
            ' After the history was cleared, the delete of P1 was its only record. Undo is
            ' therefore off once that delete is undone.
            Assert.False(edit_menu.mnuEditUndo.Enabled)
        End Sub

        ''' <summary>
        ''' Adding a node, trimming P4 at P2, a kind typed in the property grid and deleting P2 are undone
        ''' backwards and redone forwards from the Edit menu; Redo is offered while an undone edit is left.
        ''' </summary>
        <Fact>
        Public Sub Edits_AreUndoneBackwardsAndRedoneForwards()
            Dim properties As New unEdFrmProperties
            ' The form is never shown. Its grid and label are handed over so that FillPropertyGrid
            ' fills this grid, which the kind edit reads.
            InitialisePropertyGrid(properties.propGrid, properties.lblList)
            ' The state joins the count of enabled nodes, P4's vertices, A1's kind and the Enabled
            ' flags of P1 and P2. At the start it reads "3 40,70,100,20 meadow True True".
            Dim state = Function() String.Join(" ", objTables("nodes").Features.Where(Function(f) f.Enabled).Count, String.Join(",", Vertexes("pipes", "P4")),
                                              objTables("areas").Feature("A1").DataRow("kind"), objTables("pipes").Feature("P1").Enabled, objTables("pipes").Feature("P2").Enabled)
            Dim states As New List(Of String) From {state()}
            Dim edits() As Action = {
                Sub()
                    plan.toolAdd.PerformClick()
                    plan.toolTable.SelectedIndex = plan.toolTable.Items.IndexOf("nodes")
                    ' (20,60) is away from every node, so the add tool makes a fourth node and the
                    ' count goes to 4.
                    ClickAt(20, 60)
                End Sub,
                Sub()
                    plan.toolSpecEditLineTrim.PerformClick()
                    ClickAt(45, 65.83)
                    ClickAt(90, 67.5)
                End Sub,
                Sub()
                    unEdProperiesEditor.TableName = "areas"
                    ' Index 0 of areas is A1, the first area added.
                    unEdProperiesEditor.FeatureIndex = 0
                    unEdProperiesEditor.FillPropertyGrid()
                    Dim root As GridItem = properties.propGrid.SelectedGridItem
                    ' The grid's selected item is climbed to the root. The properties sit one
                    ' level below the root's categories, which is why the search goes two levels
                    ' down.
                    Do While root.Parent IsNot Nothing
                        root = root.Parent
                    Loop
                    Dim kind As GridItem = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).First(Function(i) i.PropertyDescriptor.Name = "kind")
                    ' The value is set through the grid item, found by reflection on its runtime
                    ' type. The change therefore takes the grid's own path to the feature, and the
                    ' history records it like the other edits.
                    kind.GetType.GetMethod("SetValue").Invoke(kind, {"field", Nothing})
                End Sub,
                Sub()
                    plan.toolDelete.PerformClick()
                    plan.toolTable.SelectedIndex = plan.toolTable.Items.IndexOf("pipes")
                    ClickAt(80, 55)
                End Sub}
            For Each edit As Action In edits
                edit()
                states.Add(state())
            Next
            ' Five distinct states prove that each edit changed something. An Undo that did
            ' nothing could then not pass.
            Assert.Equal(5, states.Distinct.Count)
            ' Undo walks back from states(3), the state before the delete, to states(0). After
            ' each Undo, at least the edit just undone is left to redo.
            For i As Integer = 3 To 0 Step -1
                main.mnuEditUndo.PerformClick()
                Assert.Equal(states(i), state())
                Assert.True(main.mnuEditRedo.Enabled)
            Next
            ' Redo walks forward from states(1) to states(4). Once all four are redone, Redo turns
            ' off.
            For i As Integer = 1 To 4
                main.mnuEditRedo.PerformClick()
                Assert.Equal(states(i), state())
            Next
            Assert.False(main.mnuEditRedo.Enabled)
            ' a new edit after an undo: the undone delete can no longer be redone, and Undo steps back in order
            main.mnuEditUndo.PerformClick()
            ' The delete tool is still active on pipes, and (20,10) lies on P1, so this click
            ' deletes P1 as a new edit.
            ClickAt(20, 10)
            Assert.False(main.mnuEditRedo.Enabled)
            main.mnuEditUndo.PerformClick()
            ' Undoing the delete of P1 brings back states(3): P1 is enabled and P2 was restored by
            ' the earlier Undo.
            Assert.Equal(states(3), state())
            Assert.True(main.mnuEditRedo.Enabled)
            main.mnuEditUndo.PerformClick()
            ' The next Undo reverses the kind edit, which skips the dropped delete of P2.
            Assert.Equal(states(2), state())
        End Sub

        <Fact>
        Public Sub ThematicMapByValue_DrawsEachFeatureWithTheStyleOfItsRange()
            ' A feature takes the range whose single_value equals its kind. A1's meadow gets range
            ' 0 and A2's forest gets range 1.
            Dim thema As New structThematicMap With {.name = "kinds", .src_table = "areas", .src_column = "kind", .num_ranges = 2}
            ReDim thema.RangeArray(1)
            For i As Integer = 0 To 1
                Dim c As Color = {Color.Red, Color.Lime}(i)
                Dim style As IGraphicObjectRegionStyle = CreateNewGraphicObjectStyle(enumFeatureType.Region)
                ' The fore and back colours are the same, so a sampled pixel has that colour
                ' whatever the hatch.
                style.Brush = New Global.sellaTia.Style.clsBrush(enumBrushType.SolidColor, c, c, Drawing2D.HatchStyle.Cross)
                thema.RangeArray(i) = New structThematicMapRange With {.single_value = {"meadow", "forest"}(i), .Style = style}
            Next
            objThematicMaps.Add(thema)
            SetLayer("areas", True, "kinds")
            plan.PublicRedrawAll()

            Using image As Bitmap = CType(plan.GetImage, Bitmap)
                ' (35,115) lies inside A1 and (110,115) inside A2, well away from their outlines.
                For Each c In {Tuple.Create(35.0, 115.0, Color.Red), Tuple.Create(110.0, 115.0, Color.Lime)}
                    Dim p As Point
                    unEdGraphicObject.RecalculateUnitsToPixels(c.Item1, c.Item2, p.X, p.Y, canvas.ZoomRect, canvas.MarginXY, canvas.ScaleRate)
                    Assert.Equal(c.Item3.ToArgb, image.GetPixel(p.X, p.Y).ToArgb)
                Next
            End Using
        End Sub

        <Fact>
        Public Sub RenamedMapWindow_IsListedAndOpenedUnderItsNewName()
            ' the project explorer docked as the start docks it (the main window refreshes the first one)
            Dim explorer As unEdFrmDataset = main.dockPanel.Contents.OfType(Of unEdFrmDataset).FirstOrDefault
            If explorer Is Nothing Then explorer = New unEdFrmDataset : explorer.Show(main.dockPanel)
            plan.Activate()
            ' A Windows Forms timer ticks on the UI thread while a message loop runs. It can
            ' therefore fill in and accept the rename box while the menu click is still waiting on
            ' it, and Using stops the timer afterwards.
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       ' ToList is taken first, so accepting the box does not
                                       ' change OpenForms while it is being enumerated.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Změna názvu").ToList
                                           box.Controls.OfType(Of TextBox).Single.Text = "Sewers"
                                           CType(box.AcceptButton, Button).PerformClick()
                                       Next
                                   End Sub
                t.Start()
                main.mnuWinRenamePlan.PerformClick()
            End Using
            ' Find searches node keys at every level. Single requires exactly one node keyed by
            ' the new name.
            explorer.tvData.SelectedNode = explorer.tvData.Nodes.Find("Sewers", True).Single
            Dim windows As Integer = main.dockPanel.Documents.OfType(Of unEdFrmPlan).Count
            ' The private handler is called with ctxMenuOpen as sender, as the tree's Open menu
            ' item would call it.
            explorer.GetType.GetMethod("ctxMenu_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(explorer, {explorer.ctxMenuOpen, EventArgs.Empty})
            explorer.Close()
            ' Opening the map by its new name opens no second window and makes the existing one
            ' active.
            Assert.Equal(windows, main.dockPanel.Documents.OfType(Of unEdFrmPlan).Count)
            Assert.Same(plan, main.dockPanel.ActiveDocument)
        End Sub

        <Fact>
        Public Sub RasterProperties_Apply_DrawsAnImageAtItsNewCorners()
            ' a red 4 x 2 image whose world file puts it at 0..40 x 80.006..100.006
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_raster.png")
            Using image As New Bitmap(4, 2)
                Using g As Graphics = Graphics.FromImage(image)
                    g.Clear(Color.Red)
                End Using
                image.Save(file, Imaging.ImageFormat.Png)
            End Using
            ' The world file gives 10-unit pixels with y going down. Its last two lines place the
            ' centre of the upper-left pixel, so the corner is half a pixel back: 5-5 = 0 and
            ' 95.006+5 = 100.006. Four by two pixels then reach 40 and 80.006.
            IO.File.WriteAllLines(IO.Path.ChangeExtension(file, "pgw"), {"10", "0", "0", "-10", "5", "95.006"})
            Dim raster As New unEdGDALRaster With {.DataSourceFileName = file}
            raster.LoadRasterFile()
            objRasters(raster.Name) = raster
            plan.TableAdd(raster.Name)
            ' The Y corners are kept as they were before the dialog, because only the X boxes are
            ' changed below.
            Dim top As Double = raster.UpperLeftCorner.Y, bottom As Double = raster.LowerRightCorner.Y
            Using properties As New unEdFrmRaster With {.TableName = raster.Name}
                properties.Show()
                ' The image is moved to x 100..140 and keeps its height.
                properties.txtULCX.Text = "100"
                properties.txtLRCX.Text = "140"
                properties.cmdApply.PerformClick()
            End Using
            ' the corners left as shown keep their stored value
            Assert.Equal({top, bottom}, {raster.UpperLeftCorner.Y, raster.LowerRightCorner.Y})
            Using image As Bitmap = CType(plan.GetImage, Bitmap)
                ' (120,90) is now inside the moved image. (20,90) is where the image was, now
                ' empty white.
                For Each c In {Tuple.Create(120.0, 90.0, Color.Red.ToArgb), Tuple.Create(20.0, 90.0, Color.White.ToArgb)}
                    Dim p As Point
                    unEdGraphicObject.RecalculateUnitsToPixels(c.Item1, c.Item2, p.X, p.Y, canvas.ZoomRect, canvas.MarginXY, canvas.ScaleRate)
                    Assert.Equal(c.Item3, image.GetPixel(p.X, p.Y).ToArgb)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' A value grid of three classes is drawn with the ramp's colours, its lowest class (the
        ''' near-white minimum colour) and its highest (black) included.
        ''' </summary>
        <Fact>
        Public Sub ValueGrid_DrawsItsLowestAndHighestClass()
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sellaTia_grid.asc")
            ' This is an ESRI ASCII grid of 3 x 1 cells of 10 units, with its lower-left corner at
            ' (0,80). The values 1, 2 and 3 lie over x 0..10, 10..20 and 20..30, all at y 80..90.
            IO.File.WriteAllLines(file, {"ncols 3", "nrows 1", "xllcorner 0", "yllcorner 80", "cellsize 10", "1 2 3"})
            Dim raster As New unEdGDALRaster With {.DataSourceFileName = file}
            raster.LoadRasterFile()
            objRasters(raster.Name) = raster
            plan.TableAdd(raster.Name)
            plan.PublicRedrawAll()
            Using image As Bitmap = CType(plan.GetImage, Bitmap)
                ' (5,85) falls in the value-1 cell and (25,85) in the value-3 cell.
                For Each c In {Tuple.Create(5.0, 85.0, Color.FromArgb(250, 250, 250)), Tuple.Create(25.0, 85.0, Color.Black)}
                    Dim p As Point
                    unEdGraphicObject.RecalculateUnitsToPixels(c.Item1, c.Item2, p.X, p.Y, canvas.ZoomRect, canvas.MarginXY, canvas.ScaleRate)
                    Assert.Equal(c.Item3.ToArgb, image.GetPixel(p.X, p.Y).ToArgb)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The property grid shows a pipe's sub-type by the name its relation gives the code (a small
        ''' integer, as an Access project stores it), and shows a pipe whose sub-type is empty.
        ''' </summary>
        <Fact>
        Public Sub PropertyGrid_ShowsTheSubTypeNameOfItsCode_AndAPipeWithoutSubType()
            Dim properties As New unEdFrmProperties
            InitialisePropertyGrid(properties.propGrid, properties.lblList)
            CreateNewTable("pipe_kinds", "unassigned", enumFeatureType.ftNonSpatial, "pipe kinds")
            Dim kinds As DataTable = objTables("pipe_kinds").DataTable
            ' The code column is Short, to match the small integer code the summary describes.
            kinds.Columns.Add("code", GetType(Short))
            kinds.Columns.Add("name", GetType(String))
            ' The values are positional, so the leading three fill the columns that come before
            ' code and name.
            kinds.Rows.Add(Nothing, True, False, 1, "sewer")
            kinds.Rows.Add(Nothing, True, False, 2, "drain")
            objDataRelations.Add(New structDataRelations With {.src_table = "pipes", .src_column = "SUB_TYPE", .rel_table = "pipe_kinds",
                                                               .rel_column = "code", .show_column = "name", .order_column = "code"})
            ' Code 2 matches the drain row, so P1's sub-type shows as drain.
            objTables("pipes").Feature("P1").DataRow("SUB_TYPE") = 2
            objTables("pipes").Feature("P2").DataRow("SUB_TYPE") = DBNull.Value
            Dim shown = Function(index As Integer) As String
                            unEdProperiesEditor.TableName = "pipes"
                            unEdProperiesEditor.FeatureIndex = index
                            unEdProperiesEditor.FillPropertyGrid()
                            Dim root As GridItem = properties.propGrid.SelectedGridItem
                            Do While root.Parent IsNot Nothing
                                root = root.Parent
                            Loop
                            Dim items = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem))
                            ' The values of UNEDID and SUB_TYPE are joined with a space. A null
                            ' value joins as empty, so P2 gives "P2 " with a trailing space.
                            Return String.Join(" ", {"UNEDID", "SUB_TYPE"}.Select(Function(n) items.First(Function(i) i.PropertyDescriptor.Name = n).Value))
                        End Function
            ' Index 0 of pipes is P1, the first pipe added.
            Assert.Equal("P1 drain", shown(0))
            Assert.Equal("P2 ", shown(1))
        End Sub

    End Class

End Namespace
