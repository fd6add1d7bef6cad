Imports System.Data
Imports System.IO
Imports sellaTia.TypeLib

Namespace ProjectFiles

    ''' <summary>
    ''' A project built in code, saved by the program's own savers and read back by its loaders.
    ''' </summary>
    Public Class ProjectFileTests
        Implements IDisposable

        ''' <summary>
        ''' Shared so the one loaded main window serves every test. OpenApplicationInfoProjectName
        ''' and the File &gt; Save handler both run on it.
        ''' </summary>
        Private Shared ReadOnly mainForm As unEdMDIForm = MainWindow.Form()
        ''' <summary>
        ''' Each test instance gets its own folder from a new Guid, so tests never share project
        ''' files. Dispose removes the folder only if a test created it.
        ''' </summary>
        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sellaTia_project_" & Guid.NewGuid.ToString("N"))


        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub

        Private Shared Sub AddFeature(table As clsFeatureTable, type As enumGraphicObjectType, id As String, depth As Double, ParamArray xy() As Double)
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            ' The next index is the current feature count, so P1 gets 0 and P2 gets 1. Depth is
            ' written once the feature has been added to the table.
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(type, points), table.Features.Count, id)
            table.FeatureAdd(f)
            f.DataRow("depth") = depth
        End Sub

        ''' <summary>
        ''' Point, polyline and polygon tables with a depth attribute, a sub-type table related to the
        ''' polylines, a label definition and a thematic map of the points.
        ''' </summary>
        Private Shared Sub BuildProject()
            NullProjectObjects()
            Dim types() As enumFeatureType = {enumFeatureType.Point, enumFeatureType.Edge, enumFeatureType.Region, enumFeatureType.ftNonSpatial}
            Dim names() As String = {"points", "lines", "regions", "sub_types"}
            ' names and types are paired by index. All four tables are given the unEd data source
            ' type.
            For i As Integer = 0 To 3
                CreateNewTable(names(i), "unassigned", types(i), names(i) & " of the test")
                objTables(names(i)).DataSourceType = enumDataSourceType.unEd
            Next
            ' The range 0 To 2 leaves sub_types without a depth column.
            For i As Integer = 0 To 2
                objTables(names(i)).ColumnAdd(New DataColumn("depth", GetType(Double)))
            Next
            ' Single and Double columns show 3 decimals, as those of a loaded project
            For Each t As clsFeatureTable In objTables.Values
                For Each c As DataColumn In t.DataTable.Columns
                    ' Columns of other types get no decimals entry. DescribeProject writes that as
                    ' empty.
                    If c.DataType Is GetType(Single) OrElse c.DataType Is GetType(Double) Then c.ExtendedProperties("decimals") = 3
                Next
            Next
            AddFeature(objTables("points"), enumGraphicObjectType.POINT, "P1", 1.5, 10, 20)
            AddFeature(objTables("points"), enumGraphicObjectType.POINT, "P2", 3.25, 110, 70)
            AddFeature(objTables("lines"), enumGraphicObjectType.UsekObjekt, "L1", 2.5, 0, 0, 30, 40, 60, 0)
            ' R1 is the rectangle 0..80 x 0..50, given as four corners.
            AddFeature(objTables("regions"), enumGraphicObjectType.enumPolygon, "R1", 4, 0, 0, 0, 50, 80, 50, 80, 0)
            objTables("lines").Feature("L1").DataRow("SUB_TYPE") = 2
            CType(objTables("points").DefaultStyle, IGraphicObjectPointStyle).Diameter = 7
            Dim style As IGraphicObjectPointStyle = CreateNewGraphicObjectStyle(enumFeatureType.Point)
            style.Diameter = 5
            ' P2 has its own diameter of 5 against the table default of 7. A loader must therefore
            ' keep a feature's style apart from its table's.
            objTables("points").Feature("P2").Style = style
            Dim sub_types As DataTable = objTables("sub_types").DataTable
            sub_types.Columns.Add("code", GetType(Integer))
            sub_types.Columns.Add("name", GetType(String)).MaxLength = 50
            sub_types.Rows.Add(Nothing, True, False, 1, "sewer")
            sub_types.Rows.Add(Nothing, True, False, 2, "drain")
            ' The lines' SUB_TYPE is looked up in sub_types.code and shown by name. L1's code 2
            ' names drain.
            objDataRelations.Add(New structDataRelations With {.src_table = "lines", .src_column = "SUB_TYPE", .rel_table = "sub_types",
                                                               .rel_column = "code", .show_column = "name", .order_column = "code"})
            Dim font As New Global.sellaTia.Style.clsFont With {.Name = "Arial", .Size = 3.5, .Bold = True}
            objLabelDefinition.Add(New structLabelDef With {.description = "depth labels", .source_table = "points", .target_table = "points_labels",
                                                           .target_value = "[depth]", .Font = font, .offset = New PointF(1, -2)})
            ' The two ranges split depth at 2: P1's 1.5 falls in shallow and P2's 3.25 in deep.
            Dim thema As New structThematicMap With {.name = "depth map", .src_table = "points", .src_column = "depth", .thema_type = 1, .num_ranges = 2}
            ReDim thema.RangeArray(1)
            thema.RangeArray(0) = New structThematicMapRange With {.description = "shallow", .min_value = 0, .max_value = 2, .single_value = "",
                                                                   .Style = CreateNewGraphicObjectStyle(enumFeatureType.Point)}
            thema.RangeArray(1) = New structThematicMapRange With {.description = "deep", .min_value = 2, .max_value = 10, .single_value = "",
                                                                   .Style = CreateNewGraphicObjectStyle(enumFeatureType.Region)}
            objThematicMaps.Add(thema)
            ' DescribeProject writes the centre of this view as ((-10+140)\2, (90-10)\2) = (65,
            ' 40).
            Dim plan As New unEdPlan With {.Name = "Map 1", .ZoomRect = Rectangle.FromLTRB(-10, 90, 140, -10)}
            plan.TableAdd("regions")
            plan.TableAdd("points", True, True)
            objPlans.Add(plan.Name, plan)
        End Sub

        ''' <summary>
        ''' The project as text: tables with their style, columns (type, length, decimals), key and rows (bytes as Base64), then the
        ''' relations, label definitions and, when asked, the plans and thematic maps.
        ''' </summary>
        Private Shared Function DescribeProject(with_thematic_maps_and_plans As Boolean) As String
            Dim sb As New Text.StringBuilder
            ' The text follows the order in which each collection enumerates. A loader that gives
            ' back the same items in another order fails the comparison.
            For Each t As clsFeatureTable In objTables.Values
                sb.AppendFormat("table {0} {1} {2} {3} {4} {5} {6}", t.Name, t.DataSet, t.FeatureType, t.DataSourceType, t.Description, t.Features.Count,
                                Convert.ToBase64String(GetByteArrayFromGraphicObjectStyle(t.DefaultStyle))).AppendLine()
                For Each c As DataColumn In t.DataTable.Columns
                    sb.AppendFormat(" {0}:{1}:{2}:{3}", c.ColumnName, c.DataType.Name, c.MaxLength, c.ExtendedProperties("decimals"))
                Next
                sb.Append(" key ").AppendLine(String.Join(",", t.DataTable.PrimaryKey.Select(Function(c) c.ColumnName)))
                For Each r As DataRow In t.DataTable.Rows
                    For Each v As Object In r.ItemArray
                        ' Byte arrays are written as Base64 so they compare by content. Any other
                        ' value goes through ToString, and a DBNull writes as empty.
                        sb.Append(" ").Append(If(TypeOf v Is Byte(), Convert.ToBase64String(CType(v, Byte())), v.ToString))
                    Next
                    sb.AppendLine()
                Next
            Next
            For Each d As structDataRelations In objDataRelations
                sb.AppendLine(String.Join(" ", "relation", d.src_table, d.src_column, d.rel_table, d.rel_column, d.show_column, d.order_column))
            Next
            For Each l As structLabelDef In objLabelDefinition
                sb.AppendLine(String.Join(" ", "label", l.description, l.source_table, l.target_table, l.target_value, l.Font.Name, l.Font.Size, l.Font.Bold, l.offset))
            Next
            If with_thematic_maps_and_plans Then
                For Each p As unEdPlan In objPlans.Values
                    ' The centre uses integer division, and each layer is written as its name
                    ' followed by its SnapMouse flag.
                    sb.AppendLine(String.Join(" ", "plan", p.Name, (p.ZoomRect.Left + p.ZoomRect.Right) \ 2, (p.ZoomRect.Top + p.ZoomRect.Bottom) \ 2, String.Join(",", p.Canvas.Tables.Select(Function(t) t.Name & t.SnapMouse))))
                Next
                For Each m As structThematicMap In objThematicMaps
                    sb.AppendLine(String.Join(" ", "thema", m.name, m.src_table, m.src_column, m.thema_type, m.num_ranges))
                    For Each r As structThematicMapRange In m.RangeArray
                        sb.AppendLine(String.Join(" ", " range", r.description, r.min_value, r.max_value, r.single_value, Convert.ToBase64String(GetByteArrayFromGraphicObjectStyle(r.Style))))
                    Next
                Next
            End If
            Return sb.ToString
        End Function

        <Fact>
        Public Sub SavedProject_LoadsBackEqual_FromH4dbAndXml()
            Directory.CreateDirectory(folder)
            BuildProject()
            ' The project is described before saving. The same text is expected after the load.
            Dim built As String = DescribeProject(True)

            ApplicationInfo.ProjectName = Path.Combine(folder, "project.h4db")
            unEdDataSQLite.SaveSQLiteDataFile()
            ' The project objects are reset between save and load, so the text described next is
            ' what the loader built.
            NullProjectObjects()
            unEdDataSQLite.LoadSQLiteDataFile(ApplicationInfo.ProjectName)
            Assert.Equal(built, DescribeProject(True))
            ' P2's vertex must come back exactly, which the text does not check.
            Assert.Equal(New Double() {110, 70}, {objTables("points").Feature("P2").GraphicObject.Vertex(0).X, objTables("points").Feature("P2").GraphicObject.Vertex(0).Y})

            ' The project is rebuilt from scratch for the XML round.
            BuildProject()
            ' a keyed table, as a label table is keyed by UNEDID
            objTables("points").DataTable.PrimaryKey = {objTables("points").DataTable.Columns("UNEDID")}
            ' The XML round compares tables, relations and labels only, because plans and thematic
            ' maps are left out of the text.
            built = DescribeProject(False)
            ApplicationInfo.ProjectName = Path.Combine(folder, "project.xml")
            unEdDataXML.SaveDataStructureFile()
            NullProjectObjects()
            unEdDataXML.LoadFeatureStructureFile(ApplicationInfo.ProjectName, True, False)
            Assert.Equal(built, DescribeProject(False))
        End Sub

        <Fact>
        Public Sub Save_KeepsAProjectOpenedFromXmlInItsFileAsXml()
            Directory.CreateDirectory(folder)
            BuildProject()
            ApplicationInfo.ProjectName = Path.Combine(folder, "project.xml")
            unEdDataXML.SaveDataStructureFile()
            ' The project is opened from the XML file just written, as the program opens a
            ' project.
            mainForm.OpenApplicationInfoProjectName()
            objTables("points").Feature("P1").DataRow("depth") = 9
            ' what File > Save runs once the licence check has enabled it
            GetType(unEdMDIForm).GetMethod("mnuFileSave_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mainForm, {Nothing, EventArgs.Empty})
            NullProjectObjects()
            ' The project is reloaded from the same file, so the depth of 9 shows that Save wrote
            ' to that XML file.
            unEdDataXML.LoadFeatureStructureFile(ApplicationInfo.ProjectName, True, False)
            Assert.Equal(9.0, objTables("points").Feature("P1").DataRow("depth"))
        End Sub

        ''' <summary>
        ''' The pipes of tests/data/start_network.xml have no STYLE: the style dialog shows the table's default.
        ''' </summary>
        <Fact>
        Public Sub FeatureReadWithoutStyle_HasTheStyleOfItsTable()
            ' The path is relative to the folder the tests run from, one level up.
            ApplicationInfo.ProjectName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "start_network.xml")
            mainForm.OpenApplicationInfoProjectName()
            ' FeatureIndex 1 is a pipe without a stored style. The dialog's style must give the
            ' same bytes as the table's default.
            Using dialog As New unEdFrmStyle With {.TableName = "pipes", .FeatureIndex = 1}
                Assert.Equal(GetByteArrayFromGraphicObjectStyle(objTables("pipes").DefaultStyle), GetByteArrayFromGraphicObjectStyle(dialog.GraphicObjectStyle))
            End Using
        End Sub

        ''' <summary>
        ''' Clearing the database removes the deleted features from the file for good.
        ''' </summary>
        <Fact>
        Public Sub ClearDatabase_RemovesDeletedFeaturesFromTheFile()
            Directory.CreateDirectory(folder)
            BuildProject()
            ' P1 is only disabled, so it is still saved into the file.
            objTables("points").Feature("P1").Enabled = False
            ApplicationInfo.ProjectName = Path.Combine(folder, "project.db")
            unEdDataSQLite.SaveSQLiteDataFile()
            unEdDataSQLite.ClearSQLiteDatabase()
            unEdDataSQLite.LoadSQLiteDataFile(ApplicationInfo.ProjectName)
            Assert.Equal(1, objTables("points").Features.Count)
            ' The filter matches enabled and disabled features alike. A disabled P1 left in the
            ' file would be listed, so only P2 shows that P1 was removed.
            Assert.Equal({"P2"}, objTables("points").SelectObjectIDs("ENABLED=False or ENABLED=True"))
        End Sub

        <Fact>
        Public Sub FileThatIsNoProject_IsLoggedWithItsName_AndAnXmlOneKeepsTheOpenProject()
            Directory.CreateDirectory(folder)
            ' The .h4db file and one .xml file hold plain text. other_root.xml holds a valid XML
            ' document with another root.
            For Each name As String In {"text.h4db", "text.xml", "other_root.xml"}
                Dim file_name As String = Path.Combine(folder, name)
                File.WriteAllText(file_name, If(name = "other_root.xml", "<other/>", "this is not a project"))
                BuildProject()
                Dim built As String = DescribeProject(True)
                ' This name is never written in this test. Only its value is checked after the
                ' failed load.
                ApplicationInfo.ProjectName = Path.Combine(folder, "project.xml")
                If name.EndsWith(".xml") Then
                    ' a file with another root is refused with a message, which is closed here
                    Using t As New Windows.Forms.Timer With {.Interval = 100}
                        ' Any open form of that type name is closed, and ToList is taken first so
                        ' closing does not change OpenForms while it is enumerated.
                        AddHandler t.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList.ForEach(Sub(f) f.Close())
                        t.Start()
                        unEdDataXML.LoadFeatureStructureFile(file_name, True, False)
                    End Using
                    Assert.Equal(built, DescribeProject(True))
                    Assert.Equal(Path.Combine(folder, "project.xml"), ApplicationInfo.ProjectName)
                    ' A file with another root writes no log entry that is checked, so this round
                    ' ends here.
                    If name = "other_root.xml" Then Continue For
                Else
                    unEdDataSQLite.LoadSQLiteDataFile(file_name)
                    ' The five counts add to 0 only when every project collection is empty after
                    ' the failed SQLite load.
                    Assert.Equal(0, objTables.Count + objDataRelations.Count + objLabelDefinition.Count + objThematicMaps.Count + objPlans.Count)
                End If
                ' the entry names the file
                Dim logs As New Text.StringBuilder
                For Each log As String In Directory.GetFiles(SpecialFolderMyDocuments, "_error_*.log")
                    ' FileShare.ReadWrite lets a log still held open for writing be read. All
                    ' matching logs are joined, so an entry in any of them counts.
                    Using s As New FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
                        logs.Append(r.ReadToEnd)
                    End Using
                Next
                Assert.Contains("Detail: " & file_name, logs.ToString)
            Next
        End Sub

    End Class

End Namespace
