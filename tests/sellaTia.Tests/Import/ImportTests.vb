Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.Import

Namespace Import

    ''' <summary>
    ''' The import plug-in as the program joins it: created with the main window loaded, each import run on a
    ''' file the test writes, its tables read back. The model imports sit behind IsModuleLicenced(30), which
    ''' refuses here: the tests call what the menu handlers call after the check.
    ''' </summary>
    Public Class ImportTests
        Implements IDisposable

        ''' <summary>
        ''' Created once and shared by every test in the class, because it is a Shared ReadOnly
        ''' field. OpenPlugin touches the main window before it builds unEdImport, so the window
        ''' already exists when the plug-in object is constructed.
        ''' </summary>
        Private Shared ReadOnly plugin As IPlugin = OpenPlugin()
        ''' <summary>
        ''' Each test instance gets its own folder under the system temp path. The folder is named
        ''' by a new GUID in "N" format (32 hex digits, no dashes), so files written by one test
        ''' never meet another's. Dispose removes the folder when the test ends.
        ''' </summary>
        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sellaTia_import_" & Guid.NewGuid.ToString("N"))


        ''' <summary>
        ''' The order matters: MainWindow.Form() runs first, so the plug-in is created after the
        ''' main window, the same way the program joins it.
        ''' </summary>
        Private Shared Function OpenPlugin() As IPlugin
            MainWindow.Form()
            Return New unEdImport()
        End Function

        ''' <summary>
        ''' xUnit makes a new instance of the class for every test. Each test therefore starts with
        ''' an empty folder and a new empty project. Tests that import several files in a row call
        ''' LoadNewEmptyProject themselves between imports.
        ''' </summary>
        Public Sub New()
            Directory.CreateDirectory(folder)
            MainWindow.Form().LoadNewEmptyProject()
        End Sub

        ''' <summary>
        ''' Deletes the test folder recursively. Imports and tests leave several files and
        ''' subfolders here: shapefile parts, workbooks, exported .inp files and survey folders.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(folder, True)
        End Sub

        ''' <summary>
        ''' Writes each string as one line of a new file in the test folder and returns the full
        ''' path. Some callers ignore the path and only need the file to exist beside another one,
        ''' such as the .nwk11 or .g01 files.
        ''' </summary>
        Private Function WriteFile(name As String, ParamArray lines() As String) As String
            Dim file_name As String = Path.Combine(folder, name)
            File.WriteAllLines(file_name, lines)
            Return file_name
        End Function

        ''' <summary> A project table; a column named "name$" holds text, the others numbers. </summary>
        Private Shared Sub NewTable(name As String, type As enumFeatureType, ParamArray columns() As String)
            CreateNewTable(name, "test", type)
            ' A column name ending in "$" becomes a String column with the "$" trimmed, so
            ' "c_tok$" adds the text column "c_tok". Any other name, such as "staniceni", adds a
            ' Double column under that name.
            For Each column As String In columns
                objTables(name).ColumnAdd(If(column.EndsWith("$"), New DataColumn(column.TrimEnd("$"c), GetType(String)), New DataColumn(column, GetType(Double))))
            Next
        End Sub

        ''' <summary>
        ''' Single throws unless exactly one table name ends with the suffix. Callers therefore rely
        ''' on the fresh project from the constructor, or on LoadNewEmptyProject between imports
        ''' that would each add a table with the same ending.
        ''' </summary>
        Private Shared Function TableEndingWith(suffix As String) As clsFeatureTable
            Return objTables.Values.Single(Function(t) t.Name.EndsWith(suffix))
        End Function

        ''' <summary>
        ''' With module 30 refused, the File menu's import submenu is expected to hold exactly these
        ''' five items, in this order, and no model imports.
        ''' </summary>
        <Fact>
        Public Sub ModelImports_StayHiddenWithoutTheLicence()
            Assert.False(unEdImportMain.unEdService.IsModuleLicenced(30))
            ' Walks from the main form's first MenuStrip to its "mnuFile" item, then to that
            ' item's "PlugIn_IMPORT" drop-down entry. Each CType throws if an item is missing or
            ' is not a ToolStripMenuItem.
            Dim menu As ToolStripMenuItem = CType(CType(unEdImportMain.unEdService.GetMainForm().Controls.OfType(Of MenuStrip).First.Items("mnuFile"), ToolStripMenuItem).DropDownItems("PlugIn_IMPORT"), ToolStripMenuItem)
            Assert.Equal({"PlugIn_IMPORT_ImportVectorFile", "PlugIn_IMPORT_ImportTextFile", "PlugIn_IMPORT_ImportLandXML", "PlugIn_IMPORT_ImportGeodatabase", "PlugIn_IMPORT_ImportObvebex"},
                         menu.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Name).ToArray)
        End Sub


        ''' <summary> A point shapefile (.shp, .shx, .dbf) with a text attribute "name". </summary>
        Private Function WritePointShapefile(name As String, points(,) As Double, names() As String) As String
            ' The point count n sizes both headers and the record loops, and every array passed in
            ' must hold n rows.
            Dim n As Integer = names.Length
            ' Shapefile headers and record headers hold big-endian integers, while BitConverter
            ' gives little-endian bytes on the usual platforms. Reversing the four bytes turns one
            ' into the other.
            Dim big As Func(Of Integer, Byte()) = Function(v) BitConverter.GetBytes(v).Reverse().ToArray()
            ' The .shp and .shx share the 100-byte header. They differ only in the file length and
            ' in what each record holds.
            For Each ext As String In {".shp", ".shx"}
                Using w As New BinaryWriter(File.Create(Path.Combine(folder, name & ext)))
                    ' Writes the big-endian file code, then 20 bytes of zeros for the unused
                    ' header integers.
                    w.Write(big(9994)) : w.Write(New Byte(19) {})
                    ' The file length counts 16-bit words. The 100-byte header is 50 words. Each
                    ' .shp point record is an 8-byte record header plus 20 bytes of content (28
                    ' bytes, 14 words), so two points give 50 + 28 = 78. Each .shx entry is 8
                    ' bytes (4 words), so two points give 58. The little-endian version and shape
                    ' type follow.
                    w.Write(big(If(ext = ".shp", 50 + 14 * n, 50 + 4 * n))) : w.Write(1000) : w.Write(1)
                    ' The bounding box is taken from the first and last points as min and max. It
                    ' bounds the set only when the points rise in X and Y, as they do for the one
                    ' caller. The four zeros fill the Z and M ranges.
                    For Each v As Double In {points(0, 0), points(0, 1), points(n - 1, 0), points(n - 1, 1), 0, 0, 0, 0}
                        w.Write(v)
                    Next
                    ' One record per point, numbered from 1. Its content is the little-endian
                    ' shape type followed by X and Y as doubles.
                    For i As Integer = 0 To n - 1
                        If ext = ".shp" Then
                            ' The record header holds the 1-based record number and a content
                            ' length of 10 words, which is 20 bytes: a 4-byte type and two 8-byte
                            ' doubles.
                            w.Write(big(i + 1)) : w.Write(big(10)) : w.Write(1) : w.Write(points(i, 0)) : w.Write(points(i, 1))
                        Else
                            ' The index entry holds the record's offset in words, 50 + 14·i, so
                            ' the second point starts at word 64. It then repeats the same 10-word
                            ' content length.
                            w.Write(big(50 + 14 * i)) : w.Write(big(10))
                        End If
                    Next
                End Using
            Next
            ' The dBase table holds one text attribute per point, in the same order as the shapes.
            Using w As New BinaryWriter(File.Create(Path.Combine(folder, name & ".dbf")))
                ' After the version byte and three header bytes come the record count, the header
                ' length and the record length. The header is 65 bytes: a 32-byte file header, one
                ' 32-byte field descriptor and the terminator byte. Each record is 11 bytes: a
                ' deletion flag plus the 10-character field. Twenty reserved zero bytes follow.
                w.Write(CByte(3)) : w.Write(New Byte() {124, 1, 1}) : w.Write(n) : w.Write(CShort(65)) : w.Write(CShort(11)) : w.Write(New Byte(19) {})
                ' The 32-byte field descriptor is built from an 11-byte zero-padded name, the type
                ' "C" for characters, 4 reserved bytes, the field length 10 and 15 more reserved
                ' bytes: 11 + 1 + 4 + 1 + 15 = 32.
                w.Write(Text.Encoding.ASCII.GetBytes("name".PadRight(11, ChrW(0)))) : w.Write(CByte(AscW("C"c))) : w.Write(0) : w.Write(CByte(10)) : w.Write(New Byte(14) {})
                ' Byte 13 closes the field descriptors, as dBase requires.
                w.Write(CByte(13))
                For i As Integer = 0 To n - 1
                    ' A leading space marks the record as not deleted. The name is padded to the
                    ' 10-character field, so "W2" is stored as "W2" followed by eight spaces.
                    w.Write(Text.Encoding.ASCII.GetBytes(" " & names(i).PadRight(10)))
                Next
                ' Byte 26 is the dBase end-of-file marker.
                w.Write(CByte(26))
            End Using
            ' Returns the .shp path, the name the import is given. The .shx and .dbf lie beside it
            ' under the same base name.
            Return Path.Combine(folder, name & ".shp")
        End Function

        ''' <summary> As the host's reference files call it: the empty table that names the file as its source is filled. </summary>
        <Fact>
        Public Sub VectorFile_ImportFunction_FillsTheReferenceTableFromAShapefile()
            ' Two points, with the second at (30.5, 40.25) and named W2. The coordinates rise, as
            ' WritePointShapefile's box needs.
            Dim shp As String = WritePointShapefile("wells", New Double(,) {{10, 20}, {30.5, 40.25}}, {"W1", "W2"})
            ' The table is made empty and then named as coming from the .shp file. The import is
            ' expected to fill this existing table rather than add a new one.
            NewTable("wells", enumFeatureType.Point)
            objTables("wells").DataSourceName = shp
            objTables("wells").DataSourceType = enumDataSourceType.FILE
            ' With False as the fourth argument the import reports success. After this call the
            ' table holds both points, in the file's order.
            Assert.True(plugin.RunFunction("IMPORT", shp, enumDataSourceType.FILE, False))
            Dim points As clsFeatureTable = objTables("wells")
            Assert.Equal(2, points.Features.Count)
            Assert.Equal({30.5, 40.25}, {points.Features(1).GraphicObject.Vertex(0).X, points.Features(1).GraphicObject.Vertex(0).Y})
            ' Trim removes the padding the dBase field carries, so the stored text "W2" plus its
            ' trailing spaces compares equal to "W2".
            Assert.Equal("W2", points.Features(1).DataRow("name").ToString.Trim)
            ' The same call without the fourth argument is expected to return False.
            Assert.False(plugin.RunFunction("IMPORT", shp, enumDataSourceType.FILE))
            ' A path to a file that was never written also returns False.
            Assert.False(plugin.RunFunction("IMPORT", Path.Combine(folder, "missing.shp"), enumDataSourceType.FILE, False))
        End Sub

        ''' <summary>
        ''' Each DXF file here is written as alternating lines: a group code, then its value.
        ''' Between files the project is emptied, so each suffix names exactly one table.
        ''' </summary>
        <Fact>
        Public Sub DxfFile_OwnReader_CreatesPointAndLineTables()
            ' The header gives extents from (0,0) to (10,5). The entities are a point on layer
            ' wells at (3.5, 4.5), a line on roads from (0,0) to (10,5), and an MTEXT on notes
            ' with height 1, text "M" and code 50 = 30.
            Dim dxf As String = WriteFile("plan.dxf", "0", "SECTION", "2", "HEADER", "9", "$EXTMIN", "10", "0", "20", "0", "30", "0",
                                          "9", "$EXTMAX", "10", "10", "20", "5", "30", "0", "0", "ENDSEC",
                                          "0", "SECTION", "2", "ENTITIES",
                                          "0", "POINT", "8", "wells", "10", "3.5", "20", "4.5", "30", "0",
                                          "0", "LINE", "8", "roads", "10", "0", "20", "0", "30", "0", "11", "10", "21", "5", "31", "0",
                                          "0", "MTEXT", "8", "notes", "10", "1", "20", "1", "30", "0", "40", "1", "1", "M", "50", "30",
                                          "0", "ENDSEC", "0", "EOF")
            ' Each geometry kind lands in its own table with a suffix: _POINT, _POLYLINE or _TEXT.
            ' The point becomes one feature, and the line one polyline whose second vertex has X =
            ' 10.
            unEdImportDXF.OpenDXFFile(dxf, enumDataSourceType.FILE, True)
            ' the multiline text turns by its code 50 in degrees
            Assert.Equal(30.0F, CType(TableEndingWith("_TEXT").Features.Single.Style, IGraphicObjectTextStyle).Font.Orientation)
            Dim points As clsFeatureTable = TableEndingWith("_POINT")
            Assert.Equal(1, points.Features.Count)
            Assert.Equal({3.5, 4.5}, {points.Features(0).GraphicObject.Vertex(0).X, points.Features(0).GraphicObject.Vertex(0).Y})
            Dim lines As clsFeatureTable = TableEndingWith("_POLYLINE")
            Assert.Equal(1, lines.Features.Count)
            Assert.Equal(10.0, lines.Features(0).GraphicObject.Vertex(1).X)
            ' a block based at (10, 20), inserted at (100, 50) twice its size: its base point lands on the insertion point
            MainWindow.Form().LoadNewEmptyProject()
            ' Worked through: the block's line (10,20)–(12,20), less the base point (10,20), gives
            ' (0,0)–(2,0). Scaling by 2 on codes 41 and 42 gives (0,0)–(4,0). Moving to (100,50)
            ' gives (100,50)–(104,50), the four numbers asserted below.
            unEdImportDXF.OpenDXFFile(WriteFile("block.dxf", "0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "2", "B", "10", "10", "20", "20", "30", "0",
                                                "0", "LINE", "8", "0", "10", "10", "20", "20", "30", "0", "11", "12", "21", "20", "31", "0", "0", "ENDBLK", "0", "ENDSEC",
                                                "0", "SECTION", "2", "ENTITIES", "0", "INSERT", "8", "signs", "2", "B", "10", "100", "20", "50", "30", "0", "41", "2", "42", "2",
                                                "0", "ENDSEC", "0", "EOF"), enumDataSourceType.FILE, True)
            ' The line of the inserted block arrives as a single polyline feature, and its vertex
            ' list holds the transformed ends.
            Dim placed As List(Of unEdPoint) = TableEndingWith("_POLYLINE").Features.Single.GraphicObject.Vertexes
            Assert.Equal({100.0, 50.0, 104.0, 50.0}, {placed(0).X, placed(0).Y, placed(1).X, placed(1).Y})
            ' inserted a quarter turn round: the circle and the quarter arc at (2, 0) turn with it to (0, 2)
            MainWindow.Form().LoadNewEmptyProject()
            ' Block C is based at the origin. It holds a circle and an arc, both centred at (2,0)
            ' with radius 1, the arc running from 0° to 90°, and a text at (2,0) with rotation 0.
            ' The INSERT at the origin has code 50 = 90.
            unEdImportDXF.OpenDXFFile(WriteFile("turned.dxf", "0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "2", "C", "10", "0", "20", "0", "30", "0",
                                                "0", "CIRCLE", "8", "0", "10", "2", "20", "0", "30", "0", "40", "1", "0", "ARC", "8", "0", "10", "2", "20", "0", "30", "0", "40", "1", "50", "0", "51", "90",
                                                "0", "TEXT", "8", "0", "10", "2", "20", "0", "30", "0", "40", "1", "1", "A", "50", "0",
                                                "0", "ENDBLK", "0", "ENDSEC", "0", "SECTION", "2", "ENTITIES", "0", "INSERT", "8", "signs", "2", "C", "10", "0", "20", "0", "30", "0", "50", "90",
                                                "0", "ENDSEC", "0", "EOF"), enumDataSourceType.FILE, True)
            ' The circle comes in as a polygon of vertices. Its centre is checked as the middle of
            ' its X and Y extents, rounded to six places to absorb sine and cosine error.
            Dim circle As List(Of unEdPoint) = TableEndingWith("_POLYGON").Features.Single.GraphicObject.Vertexes
            Assert.Equal({0.0, 2.0}, {Math.Round((circle.Min(Function(p) p.X) + circle.Max(Function(p) p.X)) / 2, 6), Math.Round((circle.Min(Function(p) p.Y) + circle.Max(Function(p) p.Y)) / 2, 6)})
            ' The arc is the only polyline in this file, so it is the one the block's arc became.
            Dim arc As List(Of unEdPoint) = TableEndingWith("_POLYLINE").Features.Single.GraphicObject.Vertexes
            ' The arc from 0° to 90° about (2,0), turned by 90°, runs from 90° to 180° about
            ' (0,2). X goes from 0 to −1 and Y from 3 to 2, so every vertex has X ≤ 0, Y ≥ 2 and
            ' distance 1 from (0,2), with 0.01 of slack. The message shows the failing point.
            Assert.All(arc, Sub(p) Assert.True(p.X < 0.01 AndAlso p.Y > 1.99 AndAlso Math.Abs(Math.Sqrt(p.X ^ 2 + (p.Y - 2) ^ 2) - 1) < 0.01, p.X & " " & p.Y))
            ' The text's own rotation 0 plus the insert's 90 gives 90.
            Assert.Equal(90.0F, CType(TableEndingWith("_TEXT").Features.Single.Style, IGraphicObjectTextStyle).Font.Orientation)
            ' the block's attribute definition shows the insert's value, placed and turned as its ATTRIB
            MainWindow.Form().LoadNewEmptyProject()
            ' Block W holds an ATTDEF with tag NAME and default text "default". The INSERT sets
            ' code 66 to 1, the flag that attributes follow. Its ATTRIB for NAME carries W7 at
            ' (0,2) with rotation 90, and SEQEND closes the list.
            unEdImportDXF.OpenDXFFile(WriteFile("attrib.dxf", "0", "SECTION", "2", "BLOCKS", "0", "BLOCK", "2", "W", "10", "0", "20", "0", "30", "0",
                                                "0", "ATTDEF", "8", "0", "10", "2", "20", "0", "30", "0", "40", "1", "1", "default", "2", "NAME", "0", "ENDBLK", "0", "ENDSEC",
                                                "0", "SECTION", "2", "ENTITIES", "0", "INSERT", "8", "signs", "66", "1", "2", "W", "10", "0", "20", "0", "30", "0", "50", "90",
                                                "0", "ATTRIB", "8", "signs", "10", "0", "20", "2", "30", "0", "40", "1", "1", "W7", "2", "NAME", "50", "90", "0", "SEQEND", "8", "signs",
                                                "0", "ENDSEC", "0", "EOF"), enumDataSourceType.FILE, True)
            ' Only one text feature is expected. The attribute definition does not come in a
            ' second time beside the insert's value.
            Dim value As IFeature = TableEndingWith("_TEXT").Features.Single
            ' Expected: the text shows W7 rather than the default, sits at (0,2) and is turned
            ' 90°. Every value is turned to a string so that one array can mix text with rounded
            ' numbers.
            Assert.Equal({"W7", "0", "2", "90"}, {CType(value.Style, IGraphicObjectTextStyle).Text, Math.Round(value.GraphicObject.Vertex(0).X, 6).ToString, Math.Round(value.GraphicObject.Vertex(0).Y, 6).ToString, CType(value.Style, IGraphicObjectTextStyle).Font.Orientation.ToString})
        End Sub

        ''' <summary> A header without $EXTMIN/$EXTMAX: the line comes in, its table's box is the line's. </summary>
        <Fact>
        Public Sub DxfFile_OwnReader_WithoutHeaderExtents_TakesTheBoxOfItsEntities()
            ' The header holds only $ACADVER. The extents of the polyline table must therefore
            ' come from its one line, (2,1)–(12,6).
            Dim dxf As String = WriteFile("noext.dxf", "0", "SECTION", "2", "HEADER", "9", "$ACADVER", "1", "AC1009", "0", "ENDSEC",
                                          "0", "SECTION", "2", "ENTITIES",
                                          "0", "LINE", "8", "roads", "10", "2", "20", "1", "30", "0", "11", "12", "21", "6", "31", "0",
                                          "0", "ENDSEC", "0", "EOF")
            unEdImportDXF.OpenDXFFile(dxf, enumDataSourceType.FILE, True)
            Dim box As IExtends = TableEndingWith("_POLYLINE").Extends
            ' The box is the line's own: Xmin 2, Ymin 1, Xmax 12, Ymax 6.
            Assert.Equal({2.0, 1.0, 12.0, 6.0}, {box.Xmin, box.Ymin, box.Xmax, box.Ymax})
        End Sub

        ''' <summary>
        ''' Semicolon-separated survey points with a header line. The table is expected to be named
        ''' after the file, "survey".
        ''' </summary>
        <Fact>
        Public Sub TextFile_SurveyPoints_CreatesAPointTable()
            Dim txt As String = WriteFile("survey.csv", "id;x;y;z", "P1;100.5;200.25;10", "P2;110;210;11.5")
            ' The form is shown and its options set as a user would set them, then OK is clicked.
            ' Using disposes the form once the import has run.
            Using form As New unEdImportTXT() With {.FileName = txt}
                form.Show()
                form.rbnDelimSemiColon.Checked = True
                form.chkFirstLine.Checked = True
                form.chbTopologySurveyData.Checked = True
                form.OK_Button.PerformClick()
            End Using
            Dim points As clsFeatureTable = objTables("survey")
            Assert.Equal(2, points.Features.Count)
            ' The id column becomes each feature's sellaTiaID. The x, y and z columns become its
            ' vertex.
            Assert.Equal("P2", points.Features(1).sellaTiaID)
            Assert.Equal({110.0, 210.0, 11.5}, {points.Features(1).GraphicObject.Vertex(0).X, points.Features(1).GraphicObject.Vertex(0).Y, points.Features(1).GraphicObject.Vertex(0).Z})
        End Sub

        <Fact>
        Public Sub TextFile_SurveyPointsWithDecimalCommas_ComeInAsDecimals_UnderAnEnglishCulture()
            ' The same file with decimal commas: 100,5 and 200,25. Under en-US the comma is the
            ' group separator, so a plain parse would read these as 1005 and 20025.
            Dim txt As String = WriteFile("survey.csv", "id;x;y;z", "P1;100,5;200,25;10,5", "P2;110;210;11")
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' The thread culture is switched to en-US for the import and restored in Finally, even
            ' when the import throws, so later tests keep the culture they started with.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                Using form As New unEdImportTXT() With {.FileName = txt}
                    form.Show()
                    form.rbnDelimSemiColon.Checked = True
                    form.chkFirstLine.Checked = True
                    form.chbTopologySurveyData.Checked = True
                    form.OK_Button.PerformClick()
                End Using
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Dim vertex As unEdPoint = objTables("survey").Features(0).GraphicObject.Vertex(0)
            ' The commas are expected to be read as decimal points: 100.5, 200.25 and 10.5.
            Assert.Equal({100.5, 200.25, 10.5}, {vertex.X, vertex.Y, vertex.Z})
        End Sub

        <Fact>
        Public Sub TextFile_PointsWithoutZ_ComeInWithTheirXAndY()
            ' Only x and y columns and no z. This time the values are checked in the feature's
            ' DataRow columns, not on its vertex.
            Dim txt As String = WriteFile("plan.csv", "x;y", "100.5;200.25", "110;210")
            Using form As New unEdImportTXT() With {.FileName = txt}
                form.Show()
                form.rbnDelimSemiColon.Checked = True
                form.chkFirstLine.Checked = True
                form.chbTopologySurveyData.Checked = True
                ' The first entry of the survey-data list is chosen.
                form.cbTopologySurveyData.SelectedIndex = 0
                form.OK_Button.PerformClick()
            End Using
            Dim points As clsFeatureTable = objTables("plan")
            Assert.Equal(2, points.Features.Count)
            Assert.Equal({110.0, 210.0}, {CDbl(points.Features(1).DataRow("x")), CDbl(points.Features(1).DataRow("y"))})
        End Sub

        <Fact>
        Public Sub LandXml_CgPoints_CreatesAPointTable()
            ' CgPoint text lists northing, easting and elevation. A's "5000.0 3000.0 12.5" is
            ' therefore expected as X = 3000, Y = 5000, Z = 12.5. B has no code attribute and
            ' still comes in.
            Dim xml As String = WriteFile("site.xml", "<?xml version=""1.0""?>", "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2"">",
                                          "<CgPoints><CgPoint name=""A"" code=""tree"">5000.0 3000.0 12.5</CgPoint><CgPoint name=""B"">5010 3020 13</CgPoint></CgPoints>",
                                          "</LandXML>")
            unEdImportLandXML.LoadLandXmlFile(xml)
            ' The point table is named after the file plus "_CgPoints", here "site_CgPoints".
            Dim points As clsFeatureTable = TableEndingWith("_CgPoints")
            Assert.Equal(2, points.Features.Count)
            Dim a As unEdPoint = points.Features(0).GraphicObject.Vertex(0)
            Assert.Equal({3000.0, 5000.0, 12.5}, {a.X, a.Y, a.Z})
        End Sub


        ''' <summary> The manhole line 12001C lacks its last column (the note): it is passed over. </summary>
        <Fact>
        Public Sub ZalbetorSurvey_TextFilesAndWorkbook_FillManholesAndPipes()
            ' Worked values: 12001A lies at terrain 250.5 with depth 2.5, so its bottom is 248.0.
            ' 12001B carries the note "flap". 12001C has only five of the nine columns.
            Dim manholes() As String = {"ID;X;Y;TERRAIN;DEPTH;SHAPE;WIDTH;LENGTH;NOTE", "12001A;100;200;250.5;2.5;circle;1;1;", "12001B;140;200;250;3;circle;1;1;flap", "12001C;150;210;249;2"}
            Dim pipes() As String = {"ID;FROM;TO;DEPTH_FROM;DEPTH_TO;SHAPE;WIDTH;HEIGHT;NOTE", "12001P;12001A;12001B;2.5;3;circle;0.3;0.3;"}
            ' The survey import reads these two file names from the folder it is given. The
            ' returned paths are not needed.
            WriteFile("manholes.csv", manholes)
            WriteFile("pipes.csv", pipes)
            Assert.True(unEdImportStructZALBETOR.OpenZALBETORSewerSurveyTextFiles(folder))
            ' Only A and B come in; the short line for 12001C is dropped.
            Assert.Equal({"12001A", "12001B"}, objTables("k_uzel").Features.Select(Function(f) f.sellaTiaID).ToArray)
            Assert.Equal(248.0, objTables("k_uzel").Feature("12001A").DataRow("dno"))
            ' The manhole whose note reads "flap" is expected with subtype 300.
            Assert.Equal(300, objTables("k_uzel").Feature("12001B").SubType)
            Dim pipe As IFeature = objTables("k_usek").Feature("12001P")
            ' The pipe's inverts come from its manholes' terrain less the given depths: 250.5 −
            ' 2.5 = 248 at the inlet and 250 − 3 = 247 at the outlet. Its height 0.3 becomes
            ' vyska.
            Assert.Equal({248.0, 247.0, 0.3}, {CDbl(pipe.DataRow("vtok")), CDbl(pipe.DataRow("vytok")), CDbl(pipe.DataRow("vyska"))})
            ' With text files, the sewer line name is the folder's own name, the last part of its
            ' path.
            Assert.Equal(Path.GetFileName(folder), pipe.DataRow("c_stoka"))

            MainWindow.Form().LoadNewEmptyProject()
            Dim xlsx As String = Path.Combine(folder, "line7.xlsx")
            ' The workbook holds a "manhole" sheet and a "pipe" sheet. Take(3) keeps the header, A
            ' and B, so the short line for C is not repeated. Each line is split on semicolons
            ' into cells.
            Using workbook As New ClosedXML.Excel.XLWorkbook()
                For Each sheet As KeyValuePair(Of String, String()) In {New KeyValuePair(Of String, String())("manhole", manholes.Take(3).ToArray), New KeyValuePair(Of String, String())("pipe", pipes)}
                    Dim ws As ClosedXML.Excel.IXLWorksheet = workbook.Worksheets.Add(sheet.Key)
                    For r As Integer = 0 To sheet.Value.Length - 1
                        Dim cells() As String = sheet.Value(r).Split(";"c)
                        For c As Integer = 0 To cells.Length - 1
                            ' Empty parts are left as blank cells rather than written as empty
                            ' text, so the trailing NOTE of A reads as blank.
                            If cells(c).Length > 0 Then ws.Cell(r + 1, c + 1).Value = cells(c)
                        Next
                    Next
                Next
                workbook.SaveAs(xlsx)
            End Using
            ' With a workbook, the sewer line name is the file name without its extension,
            ' "line7".
            Assert.True(unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile(xlsx))
            Assert.Equal(2, objTables("k_uzel").Features.Count)
            Assert.Equal("line7", objTables("k_usek").Feature("12001P").DataRow("c_stoka"))
            ' the same workbook again: its sewer line name is taken, nothing is imported
            Assert.False(unEdImportStructZALBETOR.OpenZALBETORSewerSurveyExcelFile(xlsx))
        End Sub

        ''' <summary>
        ''' Three EPANET files, each in a clean project: a US-units file, then an editor-style file,
        ''' then a small metric network.
        ''' </summary>
        <Fact>
        Public Sub Epanet_Inp_FillsTheWaterNetworkTables()
            ' US flow units: the reservoir head in feet and the tank's minimum volume in cubic feet are stored in metres
            unEdImportEPANET.OpenINPFile(WriteFile("us.inp", "[OPTIONS]", "UNITS GPM", "HEADLOSS H-W", "[RESERVOIRS]", "R1 100", "[TANKS]", "T1 100 5 0 20 50 1000", "[TIMES]", "DURATION 4:00", "[END]"))
            ' Worked conversions: the reservoir head of 100 ft × 0.3048 = 30.48 m. In the tank
            ' line the last value, a minimum volume of 1000 ft³, × 0.0283168 = 28.3168 m³.
            Assert.Equal({30.48, 28.3168}, {Math.Round(CDbl(objTables("v_nadrz").Feature("R1").DataRow("tlak_vyska")), 4), Math.Round(CDbl(objTables("v_nadrz").Feature("T1").DataRow("min_objem")), 4)})
            ' the same options and times with the keywords in the mixed case that the EPANET editor writes
            MainWindow.Form().LoadNewEmptyProject()
            ' Leading spaces, tab separators and keywords in mixed case (Units, Headloss,
            ' Duration) must read the same as the upper-case keywords.
            unEdImportEPANET.OpenINPFile(WriteFile("editor.inp", "[OPTIONS]", " Units" & vbTab & "GPM", " Headloss" & vbTab & "C-M", "[RESERVOIRS]", " R1" & vbTab & "100", "[TIMES]", " Duration" & vbTab & "6:00", "[END]"))
            Dim settings As DataRow = objTables("epanet_settings").DataTable.Rows(0)
            ' The head is again 30.48 m. The C-M headloss is expected as calculation_author "1".
            ' The duration 6:00 is stored as the TimeSpan text "0.06:00", in days.hours:minutes.
            Assert.Equal({"30.48", "1", "0.06:00"}, {Math.Round(CDbl(objTables("v_nadrz").Feature("R1").DataRow("tlak_vyska")), 4).ToString, settings("calculation_author").ToString, settings("calc_duration").ToString})
            MainWindow.Form().LoadNewEmptyProject()
            ' An LPS network with a blank line in OPTIONS. J1 has elevation 100 and demand 2.5; J2
            ' has elevation 95 and no demand. P3 runs to X9, which no section defines. Coordinates
            ' are given for R1, J1 and J2.
            Dim inp As String = WriteFile("net.inp", "[OPTIONS]", "UNITS LPS", "", "[JUNCTIONS]", "J1 100 2.5", "J2 95",
                                          "[RESERVOIRS]", "R1 120", "[PIPES]", "P1 R1 J1 500 150 100 0 Open", "P2 J1 J2 300 100 100 0 Open", "P3 J1 X9 300 100 100 0 Open",
                                          "[COORDINATES]", "R1 0 0", "J1 100 0", "J2 100 50", "[END]")
            unEdImportEPANET.OpenINPFile(inp)
            ' The reservoir does not go to the junction table. The next lines show it in v_nadrz
            ' instead.
            Assert.Equal({"J1", "J2"}, objTables("v_uzel").Features.Select(Function(f) f.sellaTiaID).ToArray)
            Assert.Equal(2, objTables("v_uzel").Feature("J1").SubType)
            ' A junction's elevation is stored as its bottom, dno.
            Assert.Equal(95.0, objTables("v_uzel").Feature("J2").DataRow("dno"))
            Assert.Equal(1, objTables("v_nadrz").Features.Count)
            ' P3 ends at a node the file does not hold: it is passed over
            Assert.Equal({"P1", "P2"}, objTables("v_potrubi").Features.Select(Function(f) f.sellaTiaID).ToArray)
            ' A pipe's line ends at its end node's coordinates, so P2 ends at J2's (100,50).
            Assert.Equal({100.0, 50.0}, {objTables("v_potrubi").Feature("P2").GraphicObject.Vertex(1).X, objTables("v_potrubi").Feature("P2").GraphicObject.Vertex(1).Y})
        End Sub


        ''' <summary>
        ''' The [DEMANDS] rows of JC replace its [JUNCTIONS] demand, as in EPANET: its demand and inflows add up
        ''' to 2.1 L/s, read from the file and again from the file the EPANET export writes of the project.
        ''' </summary>
        <Fact>
        Public Sub Epanet_Inp_DemandsReplaceTheJunctionDemand()
            ' Gives JC's whole demand in L/s. Its own potreba is added to every q_konst of the
            ' node inflow table, all in m³/day, and the sum is divided by 86.4, because 1 L/s =
            ' 86.4 m³/day. A null potreba counts as 0.
            Dim total = Function()
                            Dim own As Object = objTables("v_uzel").Feature("JC").DataRow("potreba")
                            Return (If(IsDBNull(own), 0, CDbl(own)) + objTables("uzlovy_vtok").Features.Sum(Function(f) CDbl(f.DataRow("q_konst")))) / 86.4
                        End Function
            ' [JUNCTIONS] gives JC a demand of 2, and [DEMANDS] gives 2 and then 0.1 with a
            ' category comment. Replacing the junction demand gives 2 + 0.1 = 2.1; adding it would
            ' give 4.1.
            unEdImportEPANET.OpenINPFile(WriteFile("net.inp", "[OPTIONS]", "UNITS LPS", "[JUNCTIONS]", "JC 100 2", "[RESERVOIRS]", "R1 120", "[PIPES]", "P1 R1 JC 500 150 100 0 Open",
                                                   "[DEMANDS]", "JC 2", "JC 0.1 ;domestic", "[COORDINATES]", "R1 0 0", "JC 100 0", "[END]"))
            Assert.Equal(2.1, total(), 6)
            ' Exports the project through the export plug-in into the test folder. The file is
            ' then read into a new project, and the total must still be 2.1.
            Assert.True(Export.ExportProject.Plugin.RunFunction("EXPORT_EPANET_INP", Path.Combine(folder, "export.inp")))
            MainWindow.Form().LoadNewEmptyProject()
            unEdImportEPANET.OpenINPFile(Path.Combine(folder, "export.inp"))
            Assert.Equal(2.1, total(), 6)
        End Sub

        <Fact>
        Public Sub Mike11_Simulation_CreatesTheNetworkPointTable()
            ' The simulation's [Input] section names its network file by a relative path in single
            ' quotes. The bars are swapped for quotes so the string needs no escaping.
            Dim sim As String = WriteFile("river.sim11", "[Input]", "   nwk = |.\river.nwk11|".Replace("|", "'"), "EndSect")
            ' The network file holds two points. Point 2 lies at (150, 260.25).
            WriteFile("river.nwk11", "[POINTS]", "   point = 1, 100.5, 200, 1, 0", "   point = 2, 150, 260.25, 1, 78.1", "EndSect")
            unEdImportMIKE11.OpenSIM11File(sim)
            Dim points As clsFeatureTable = objTables("m11_points")
            Assert.Equal(2, points.Features.Count)
            ' Features are found by the point number from the file, as text.
            Assert.Equal({150.0, 260.25}, {points.Feature("2").GraphicObject.Vertex(0).X, points.Feature("2").GraphicObject.Vertex(0).Y})
            ' a simulation whose network file is missing imports nothing, not the points of the import before
            Dim tables As Integer = objTables.Count
            unEdImportMIKE11.OpenSIM11File(WriteFile("other.sim11", "[Input]", "   nwk = |.\missing.nwk11|".Replace("|", "'"), "EndSect"))
            Assert.Equal(tables, objTables.Count)
        End Sub

        ''' <summary>
        ''' The four river tables are made by the test, each with the key column the assertions
        ''' read.
        ''' </summary>
        <Fact>
        Public Sub HecRas_Project_AddsTheReachOfItsGeometry()
            NewTable("usek_toku", enumFeatureType.Edge, "c_tok$")
            NewTable("segment_toku", enumFeatureType.Edge, "usek_toku_id$")
            NewTable("profil", enumFeatureType.Edge, "usek_toku_id$")
            NewTable("stycnik", enumFeatureType.Point, "usek_toku_id$", "staniceni")
            ' The project names its current plan p01 and SI units. The plan names geometry g01.
            ' The geometry pads the river "Brook" and the reach "Upper" to fixed width.
            Dim prj As String = WriteFile("brook.prj", "Proj Title=brook", "Current Plan=p01", "SI Units")
            WriteFile("brook.p01", "Plan Title=plan", "Geom File=g01", "Flow File=f01")
            ' "Reach XY= 3" is followed by six values in 16-character columns, four on the first
            ' line and two on the next: (100,200), (300,200) and (400,260).
            WriteFile("brook.g01", "Geom Title=geometry", "River Reach=Brook           ,Upper           ", "Reach XY= 3 ",
                      String.Concat({100, 200, 300, 200}.Select(Function(v) v.ToString.PadLeft(16))), 400.ToString.PadLeft(16) & 260.ToString.PadLeft(16),
                      "", "Rch Text X Y=250,200", "", "")
            unEdImportHecRas.OpenHecRasPrjFile(prj, folder, "brook")
            Dim reach As IFeature = objTables("usek_toku").Features.Single
            ' The river name comes back without the padding it has in the file.
            Assert.Equal("Brook", reach.DataRow("c_tok"))
            Assert.Equal(3, reach.GraphicObject.Vertexes.Count)
            Assert.Equal({400.0, 260.0}, {reach.GraphicObject.Vertex(2).X, reach.GraphicObject.Vertex(2).Y})
        End Sub

        ''' <summary> A geometry blob: the byte 1, the integers, then the coordinates (WKB for {1} or {2, n}). </summary>
        Private Shared Function Blob(ints() As Integer, ParamArray xy() As Double) As Byte()
            ' BinaryWriter writes little-endian values. The leading byte 1 marks little-endian
            ' order, as in WKB. Each given integer then follows as an Int32 and each coordinate as
            ' a double.
            Using m As New MemoryStream, w As New BinaryWriter(m)
                w.Write(CByte(1))
                For Each i As Integer In ints : w.Write(i) : Next
                For Each v As Double In xy : w.Write(v) : Next
                Return m.ToArray
            End Using
        End Function

        ''' <summary>
        ''' The sellaTiaIDs of a table's features, in feature order, so the assertions check order
        ''' as well as content.
        ''' </summary>
        Private Shared Function Ids(table As String) As String()
            Return objTables(table).Features.Select(Function(f) f.sellaTiaID).ToArray
        End Function

        <Fact>
        Public Sub Swmm_Inp_FillsTheSewerTables()
            ' An LPS sewer file. J1 has invert 100 and maximum depth 3; J2 has 99.5 and no depth.
            ' O1 is a free outfall at 98. C2 has an inlet offset of 0.2. C3 runs to X9, which is
            ' not defined. OR1 links J2 to O1. C1 is circular 0.3, and C2 is a trapezoid.
            Dim inp As String = WriteFile("town.inp", "[OPTIONS]", "FLOW_UNITS LPS", "", "[JUNCTIONS]", ";;Name Elev MaxDepth", "J1 100 3", "J2 99.5",
                                          "[OUTFALLS]", "O1 98 FREE NO", "[CONDUITS]", "C1 J1 J2 50 0.013 0 0", "C2 J2 O1 40 0.013 0.2 0", "C3 J2 X9 10 0.013 0 0", "[ORIFICES]", "OR1 J2 O1 SIDE 0 0.65",
                                          "[XSECTIONS]", "C1 CIRCULAR 0.3 0 0 0 1", "C2 TRAPEZOIDAL 1 2 1 1 1",
                                          "[COORDINATES]", "J1 0 0", "J2 50 0", "O1 90 10", "[END]")
            unEdImportSWMM.OpenINPFile(inp)
            Assert.Equal({"J1", "J2", "O1"}, Ids("k_uzel"))
            ' J1's terrain is 100 + 3 = 103. J2 names no depth and is expected at 101.5, two above
            ' its invert.
            Assert.Equal({103.0, 101.5}, {CDbl(objTables("k_uzel").Feature("J1").DataRow("teren")), CDbl(objTables("k_uzel").Feature("J2").DataRow("teren"))})
            ' The outfall is expected with subtype 300 in the manhole table.
            Assert.Equal(300, objTables("k_uzel").Feature("O1").SubType)
            ' the outlet is drawn in the style of its type: the template's circle of 2 m, not a dot
            Assert.Equal(2.0, CDbl(CType(objTables("k_uzel").GetSubTypeStyles()("300"), IGraphicObjectPointStyle).Diameter))
            ' C3 ends at a node the file does not hold: it is passed over
            Assert.Equal({"C1", "C2"}, Ids("k_usek"))
            Dim c2 As IFeature = objTables("k_usek").Feature("C2")
            ' C2's inlet is J2's 99.5 plus the 0.2 offset, which is 99.7, and its outlet is O1's
            ' 98. For the trapezoid, a height of 1, a bottom width of 2 and side slopes of 1 and 1
            ' give a top width of 2 + 1·(1 + 1) = 4.
            Assert.Equal({99.7, 98.0, 4.0}, {CDbl(c2.DataRow("vtok")), CDbl(c2.DataRow("vytok")), CDbl(c2.DataRow("sirka"))})
            ' Profile names are built in millimetres: 0.3 m circular gives DN300, and a width of 4
            ' m by a height of 1 m gives TRAP4000/1000.
            Assert.Equal({"DN300", "TRAP4000/1000"}, {objTables("k_usek").Feature("C1").DataRow("c_profil_nazev"), c2.DataRow("c_profil_nazev")})
            Assert.Equal({90.0, 10.0}, {c2.GraphicObject.Vertex(1).X, c2.GraphicObject.Vertex(1).Y})
            ' The profile catalogue gets a row for the trapezoid with the same width of 4.
            Assert.Equal(4.0, objTables("c_profil_nazev").DataTable.Select("nazev='TRAP4000/1000'").Single()("sirka"))
            ' the orifice, read before the coordinates, runs between its nodes as the conduits do
            Assert.Equal({50.0, 90.0}, objTables("k_otvor").Feature("OR1").GraphicObject.Vertexes.Select(Function(v) v.X))
        End Sub

        ''' <summary> CUSTOM conduits: the SHAPE curve's fractions scaled by each conduit's full height, the curve kept as its profile. </summary>
        <Fact>
        Public Sub Swmm_Inp_CustomShapes_ScaleTheCurveByTheFullHeight()
            ' EGG1 lists its SHAPE pairs over four lines, and EGG2 all on one line. The full
            ' heights are 0.9 for E1 and 0.75 for E2.
            unEdImportSWMM.OpenINPFile(WriteFile("egg.inp", "[OPTIONS]", "FLOW_UNITS LPS", "[JUNCTIONS]", "J1 100 3", "J2 99.5", "J3 99",
                                                 "[CONDUITS]", "E1 J1 J2 50 0.013 0 0", "E2 J2 J3 40 0.013 0 0", "[XSECTIONS]", "E1 CUSTOM 0.9 EGG1 0 0 1", "E2 CUSTOM 0.75 EGG2 0 0 1",
                                                 "[CURVES]", "EGG1 SHAPE 0.0 0.0", "EGG1 0.3 0.6", "EGG1 0.7 0.6", "EGG1 1.0 0.0", "EGG2 SHAPE 0.0 0.0 0.5 0.8 1.0 0.0",
                                                 "[COORDINATES]", "J1 0 0", "J2 50 0", "J3 90 0", "[END]"))
            ' Reads sirka and vyska of a conduit, rounded to nine places to hide the
            ' floating-point error of fraction × height.
            Dim size As Func(Of String, Double()) = Function(id) {"sirka", "vyska"}.Select(Function(c) Math.Round(CDbl(objTables("k_usek").Feature(id).DataRow(c)), 9)).ToArray
            ' EGG1's widest fraction is 0.6, so 0.6 × 0.9 = 0.54 wide and 0.9 high.
            Assert.Equal({0.54, 0.9}, size("E1"))
            ' EGG2's pairs are (0,0), (0.5,0.8) and (1,0). Its widest fraction is 0.8, so 0.8 ×
            ' 0.75 = 0.6 wide and 0.75 high.
            Assert.Equal({0.6, 0.75}, size("E2"))
            ' The curve is kept unscaled as a four-point line with width as X and depth as Y. The
            ' file's (depth, width) pair (0.3, 0.6) becomes the point (0.6, 0.3).
            Assert.Equal(Blob({2, 4}, 0, 0, 0.6, 0.3, 0.6, 0.7, 0, 1.0), objTables("c_profil_nazev").DataTable.Select("nazev='EGG1'").Single()("SHAPE"))
        End Sub

        <Fact>
        Public Sub Mouse_UndAndHgf_FillManholesPipesAndCatchments()
            ' the third manhole row lacks its last column: the rest of the section is passed over
            Dim und As String = WriteFile("net.und", "[MOUSE_NODES]", "   NODEHeader = 'NodeID', 'TypeNo', 'X', 'Y', 'InvertLevel', 'GroundLevel', 'Diameter'",
                                          "   NODE = 'N1', 1, 100, 200, 250.5, 253, 1.0", "   NODE = 'N2', 3, 150, 200, 249, 252, 1.2", "   NODE = 'N3', 1, 170, 200, 248",
                                          "EndSect", "[MOUSE_LINKS]", "   LINKHeader = 'LinkID', 'FromNode', 'ToNode', 'TypeNo', 'Diameter', 'UpLevel', 'DwLevel', 'MaterialNo'",
                                          "   LINK = 'L1', 'N1', 'N2', 1, 0.4, 250.5, 249, 4", "   LINK = 'L2', 'N2', 'N9', 1, 0.4, 249, 248, 4", "EndSect",
                                          "[MOUSE_PUMPS]", "   PUMPHeader = 'PumpID', 'Location', 'FlowTo', 'StartLevel'", "   PUMP = 'P1', 'N1', 'N2', 251", "EndSect")
            ' N3 lacks its last columns. L2 runs to N9, which is never defined. Pump P1 sits at N1
            ' and pumps to N2.
            unEdImportMOUSE.OpenUNDFile(und)
            ' Called after the import, as its own step. N1, which holds the pump, is expected with
            ' subtype 240 only after it.
            unEdImportMain.AdjustSubTypeOfPumpsAndWeirs()
            Assert.Equal({"N1", "N2"}, Ids("k_uzel"))
            Dim n2 As IFeature = objTables("k_uzel").Feature("N2")
            ' N2 keeps X 150. Its invert level 249 becomes dno and its diameter 1.2 becomes sirka.
            Assert.Equal({150.0, 249.0, 1.2}, {n2.GraphicObject.Vertex(0).X, CDbl(n2.DataRow("dno")), CDbl(n2.DataRow("sirka"))})
            Assert.Equal({240, 300}, {objTables("k_uzel").Feature("N1").SubType, n2.SubType})
            Dim l1 As IFeature = objTables("k_usek").Features.Single
            ' The 0.4 m link diameter gives DN400, and MaterialNo 4 is expected as "plast".
            Assert.Equal({"L1", "DN400", "plast"}, {l1.sellaTiaID, l1.DataRow("c_profil_nazev"), l1.DataRow("c_material")})
            ' UpLevel 250.5 becomes the inlet invert vtok, and the diameter becomes sirka.
            Assert.Equal({250.5, 0.4}, {CDbl(l1.DataRow("vtok")), CDbl(l1.DataRow("sirka"))})

            ' The .hgf catchment file holds C1 at node N1, with an area of 0.25 and 40
            ' inhabitants.
            Dim hgf As String = WriteFile("net.hgf", "[MOUSE_Catchments]", "   LineHeader = 'CatchmentID', 'Location', 'CArea', 'Inhab'",
                                          "   Line = 'C1', 'N1', 0.25, 40", "EndSect")
            unEdImportMOUSE.OpenHGFFile(hgf)
            Dim catchment As IFeature = objTables("povodi").Features.Single
            Assert.Equal({0.25, 40.0}, {CDbl(catchment.DataRow("plocha")), CDbl(catchment.DataRow("obyvatel"))})
            ' The catchment is drawn at (75,225), 25 left of and 25 above N1 at (100,200), and it
            ' drains to N1.
            Assert.Equal({75.0, 225.0}, {catchment.GraphicObject.Vertex(0).X, catchment.GraphicObject.Vertex(0).Y})
            Assert.Equal("N1", catchment.ToConnection.FeatureID)
        End Sub

        <Fact>
        Public Sub MikeUrbanSimpleXml_FillsManholesAndPipes()
            ' Builds one node row whose SHAPE is the Base64 of a WKB point at (x, 200). The invert
            ' level varies, while ground 253 and diameter 1 are the same for every node.
            Dim node As Func(Of String, Double, Double, String) = Function(id, x, level) String.Format("<R MUID=""{0}"" TypeNo=""1"" InvertLevel=""{2}"" GroundLevel=""253"" Diameter=""1"" SHAPE=""{1}""/>", id, Convert.ToBase64String(Blob({1}, x, 200)), level)
            ' One link L1, whose two-point line runs from N1 at (100,200) to N2 at (150,200).
            Dim xml As String = WriteFile("mu.xml", "<MU>", "<Group Name=""msm_Node""><Rows>", node("N1", 100, 250.5), node("N2", 150, 249), "</Rows></Group>",
                                          "<Group Name=""msm_Link""><Rows>",
                                          String.Format("<R MUID=""L1"" TypeNo=""1"" Diameter=""0.3"" UpLevel=""250.5"" DwLevel=""249"" Length=""50"" MaterialID=""Concrete"" SHAPE=""{0}""/>", Convert.ToBase64String(Blob({2, 2}, 100, 200, 150, 200))),
                                          "</Rows></Group>", "</MU>")
            unEdImportMikeUrbanSimpleXML.OpenMikeUrbanSimpleXMLFile(xml)
            Assert.Equal({"N1", "N2"}, Ids("k_uzel"))
            Assert.Equal({249.0, 253.0}, {CDbl(objTables("k_uzel").Feature("N2").DataRow("dno")), CDbl(objTables("k_uzel").Feature("N2").DataRow("teren"))})
            Dim pipe As IFeature = objTables("k_usek").Features.Single
            ' Diameter 0.3 gives DN300, and the MaterialID text is kept as it is.
            Assert.Equal({"L1", "DN300", "Concrete"}, {pipe.sellaTiaID, pipe.DataRow("c_profil_nazev"), pipe.DataRow("c_material")})
            ' The file's Length 50 becomes delka, and DwLevel 249 becomes the outlet invert.
            Assert.Equal({50.0, 249.0}, {CDbl(pipe.DataRow("delka")), CDbl(pipe.DataRow("vytok"))})
            Assert.Equal({"N1", "N2"}, {pipe.FromConnection.FeatureID, pipe.ToConnection.FeatureID})
        End Sub

        ''' <summary> A SQLite file made of the statements; @n1, @n2 (node points), @l3 (pipe line) and @s4 (selection set) are blobs. </summary>
        Private Function WriteSQLite(name As String, ParamArray sql() As String) As String
            ' Writes a SQLite database from the given statements, creating the file at that path.
            Dim file_name As String = Path.Combine(folder, name)
            ' The named blobs are two node points 100 apart, a two-point line joining them, and
            ' the Int32 3 as four bytes for the selection set. @l3 begins with the byte 1, the
            ' integers 0 and 2, then two coordinate pairs.
            Dim blobs As New Dictionary(Of String, Byte()) From {{"@n1", Blob({1}, 1000, 2000)}, {"@n2", Blob({1}, 1100, 2000)}, {"@l3", Blob({0, 2}, 1000, 2000, 1100, 2000)}, {"@s4", BitConverter.GetBytes(3)}}
            Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file_name)
                con.Open()
                For Each statement As String In sql
                    Using cmd As New Mono.Data.Sqlite.SqliteCommand(statement, con)
                        ' Only blobs whose parameter name appears in the statement are bound. A
                        ' statement can therefore hold a blob placeholder or none.
                        For Each blob As KeyValuePair(Of String, Byte()) In blobs.Where(Function(b) statement.Contains(b.Key))
                            cmd.Parameters.AddWithValue(blob.Key, blob.Value)
                        Next
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            Return file_name
        End Function

        ''' <summary> Two manholes and a pipe, every alternative of the active scenario is 1; lengths in feet. </summary>
        <Fact>
        Public Sub SewerGems_SQLite_FillsManholesPipesAndSewers()
            ' a SQLite file without the SewerGEMS tables: nothing is imported
            unEdImportSewerGEMS.OpenSewerGemsSQLiteDatabase(WriteSQLite("other.sqlite", "create table HMIDomainElement(DomainElementID)"))
            ' A database without the expected tables adds no manholes to the empty project.
            Assert.Empty(objTables("k_uzel").Features)

            ' Active scenario 1, where every alternative is 1. Elements 1 and 2 are gravity nodes
            ' MH1 and MH2. Element 3 is conduit P1 from 1 to 2. Element 4, "Line A", labels
            ' selection set 4, whose element list @s4 holds 3.
            Dim db As String = WriteSQLite("town.sqlite",
                "create table HMIDomainDataSet(DomainDataSetID, ActiveScenarioID); insert into HMIDomainDataSet values(1, 1)",
                "create table HMIScenarioAlternative(ScenarioID, AlternativeTypeID, AlternativeID); insert into HMIScenarioAlternative values(1,1,1),(1,2,1),(1,3,1),(1,4,1),(1,7,1),(1,21,1),(1,22,1),(1,100,1)",
                "create table HMIAlternative(AlternativeID, ParentID); insert into HMIAlternative values(1, null)",
                "create table HMIDomainElement(DomainElementID, DomainElementTypeID, IsDeleted, IsPrototype, DomainDataSetID); insert into HMIDomainElement values(1,1,0,0,1),(2,1,0,0,1),(3,3,0,0,1)",
                "create table HMIModelingElement(ElementID, Label, Notes, IsDeleted, DomainDataSetID); insert into HMIModelingElement values(1,'MH1',null,0,1),(2,'MH2','CSO',0,1),(3,'P1','sanitary',0,1),(4,'Line A',null,0,1)",
                "create table HMISelectionSet(SelectionSetID, SelectionSetElementIDs, SelectionSetCount, SelectionSetType, IsDeleted, DomainDataSetID); insert into HMISelectionSet values(4, @s4, 1, 2, 0, 1)",
                "create table BaseNode(DomainElementID); insert into BaseNode values(1),(2)",
                "create table BaseNode_HMIActiveTopology_Data(DomainElementID, AlternativeID, HMIActiveTopologyIsActive); insert into BaseNode_HMIActiveTopology_Data values(1,1,1),(2,1,1)",
                "create table BaseNode_HmiDataSetGeometry_Data(DomainElementID, AlternativeID, HMIGeometry); insert into BaseNode_HmiDataSetGeometry_Data values(1,1,@n1),(2,1,@n2)",
                "create table BaseNode_Physical_Data(DomainElementID, AlternativeID, Physical_GroundElevation); insert into BaseNode_Physical_Data values(1,1,330),(2,1,329)",
                "create table GravityNode(DomainElementID); insert into GravityNode values(1),(2)",
                "create table GravityNode_Physical_Data(DomainElementID, AlternativeID, Physical_InvertElevation); insert into GravityNode_Physical_Data values(1,1,320),(2,1,319)",
                "create table GravitySurfaceStructure(DomainElementID)",
                "create table BaseLink(DomainElementID); insert into BaseLink values(3)",
                "create table BaseLink_HMIActiveTopology_Data(DomainElementID, AlternativeID, HMIActiveTopologyIsActive); insert into BaseLink_HMIActiveTopology_Data values(3,1,1)",
                "create table BaseLink_HmiDataSetGeometry_Data(DomainElementID, AlternativeID, HMIGeometry); insert into BaseLink_HmiDataSetGeometry_Data values(3,1,@l3)",
                "create table BaseLink_HMIDataSetTopology_Data(DomainElementID, AlternativeID, HMITopologyStartNodeID, HMITopologyStopNodeID); insert into BaseLink_HMIDataSetTopology_Data values(3,1,1,2)",
                "create table BaseLink_Physical_Data(DomainElementID, AlternativeID, Physical_IsUserDefinedLength, Physical_UserDefinedLength); insert into BaseLink_Physical_Data values(3,1,0,null)",
                "create table GravityLinkBase(DomainElementID)",
                "create table PhysicalLink(DomainElementID); insert into PhysicalLink values(3)",
                "create table PhysicalLink_Physical_Data(DomainElementID, AlternativeID, Physical_SetInvertToUpstream, Physical_UpstreamInvert, Physical_SetInvertToDownstream, Physical_DownstreamInvert); insert into PhysicalLink_Physical_Data values(3,1,0,320,0,319)",
                "create table Conduit(DomainElementID); insert into Conduit values(3)",
                "create table Conduit_Physical_Data(DomainElementID, AlternativeID, Physical_IsDivertedLink, DiversionType, ConduitType, ConduitShape, ConduitSpan, ConduitRise, Physical_NumberOfBarrels, Physical_ConduitShapeLabel, ConduitDiameter); " &
                "insert into Conduit_Physical_Data values(3,1,0,0,0,2,null,null,1,null,1)")
            unEdImportSewerGEMS.OpenSewerGemsSQLiteDatabase(db)
            Assert.Equal({"MH1", "MH2"}, Ids("k_uzel"))
            Dim mh1 As IFeature = objTables("k_uzel").Feature("MH1")
            ' Feet become metres: 1000 → 304.8, 2000 → 609.6, invert 320 → 97.536 and ground 330 →
            ' 100.584.
            Assert.Equal({304.8, 609.6, 97.536, 100.584}, {mh1.GraphicObject.Vertex(0).X, mh1.GraphicObject.Vertex(0).Y, CDbl(mh1.DataRow("dno")), CDbl(mh1.DataRow("teren"))})
            ' MH2, whose note reads CSO, is expected with subtype 230.
            Assert.Equal(230, objTables("k_uzel").Feature("MH2").SubType)
            Dim pipe As IFeature = objTables("k_usek").Features.Single
            ' A diameter of 1 ft is 304.8 mm and is named DN305. The sewer line is the selection
            ' set that lists the pipe.
            Assert.Equal({"P1", "DN305", "Line A"}, {pipe.sellaTiaID, pipe.DataRow("c_profil_nazev"), pipe.DataRow("c_stoka")})
            ' The user length is null and not in use, so the length comes from the line:
            ' (1000,2000) to (1100,2000) is 100 ft, which is 30.48 m.
            Assert.Equal(30.48, CDbl(pipe.DataRow("delka")), 6)
            ' The inlet invert 320 ft becomes 97.536 m.
            Assert.Equal({97.536, 1.0}, {CDbl(pipe.DataRow("vtok")), CDbl(pipe.DataRow("c_system_odvodneni"))})
            Assert.Equal({"MH1", "MH2"}, {pipe.FromConnection.FeatureID, pipe.ToConnection.FeatureID})
            ' The sewer line catalogue gets exactly one row, named after the selection set.
            Assert.Equal("Line A", objTables("c_stoka").DataTable.Rows.Cast(Of DataRow).Single()("nazev"))
        End Sub

        ''' <summary>
        ''' An EPANET file in a new project: the demand in m3/day as the water plug-ins read it, a pipe with
        ''' a vertex ending on its nodes, the pump curve stored as the EPANET export writes it back, the
        ''' duration in the project's EPANET settings.
        ''' </summary>
        <Fact>
        Public Sub Epanet_Inp_InANewProject_KeepsDemandsPipeEndsAndPumpCurves()
            ' a US-units file before: the next file, which names no units, is not read in US units
            unEdImportEPANET.OpenINPFile(WriteFile("us.inp", "[OPTIONS]", "UNITS GPM", "[JUNCTIONS]", "U1 100", "[END]"))
            ' A new project between the two files. The second file has no [OPTIONS] section at
            ' all.
            MainWindow.Form().LoadNewEmptyProject()
            unEdImportEPANET.OpenINPFile(WriteFile("town.inp", "[JUNCTIONS]", "J1 100 1", "J2 95", "[RESERVOIRS]", "R1 90", "[PIPES]", "P1 J1 J2 300 150 100 0 Open",
                                                   "[PUMPS]", "U1 R1 J1 HEAD C1", "[CURVES]", ";PUMP: C1", "C1 0 80", "C1 8 60", "C1 14 30",
                                                   "[COORDINATES]", "R1 0 0", "J1 100 0", "J2 100 50", "[VERTICES]", "P1 120 20", "[TIMES]", "DURATION 4:00", "[END]"))
            ' J1's demand of 1 L/s × 86.4 gives 86.4 m³/day.
            Assert.Equal(86.4, CDbl(objTables("v_uzel").Feature("J1").DataRow("potreba")), 6)
            ' P1 runs from J1 (100,0) through its [VERTICES] point (120,20) to J2 (100,50).
            Assert.Equal({100.0, 0, 120, 20, 100, 50}, objTables("v_potrubi").Feature("P1").GraphicObject.Vertexes.SelectMany(Function(p) {p.X, p.Y}))
            Dim curve As List(Of List(Of Double)) = Nothing
            ' The pump curve C1 is read back as HQ relation data through CommonData.
            Assert.True(New sellaTia.Common.CommonData().GetRelationData("C1", sellaTia.Common.enumDataType.HQ, curve))
            ' The first list holds the heads in rising order, 30, 60 and 80, so the file's points
            ' come back reversed.
            Assert.Equal({30.0, 60, 80}, curve(0))
            ' The second list holds the flows in m³/s: 14 L/s → 0.014, 8 → 0.008 and 0 → 0.
            Assert.Equal({0.014, 0.008, 0}, curve(1))
            ' the file's times are the computation settings the water plug-in reads
            Assert.Equal("0.04:00", objTables("epanet_settings").DataTable.Rows(0)("calc_duration"))
        End Sub

        ''' <summary> A file in US survey feet, then one without Units: the second is read in meters. </summary>
        <Fact>
        Public Sub LandXml_Units_ConvertOnlyTheFileThatDeclaresThem()
            ' In US survey feet, 3937 ft × 1200/3937 = 1200 m and 39370 ft = 12000 m. Northing
            ' comes first, so X = 12000 and Y = 1200.
            unEdImportLandXML.LoadLandXmlFile(WriteFile("feet.xml", "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2"">",
                                                        "<Units><Imperial linearUnit=""USSurveyFoot""/></Units>", "<CgPoints><CgPoint>3937 39370</CgPoint></CgPoints>", "</LandXML>"))
            ' No Units element: "10 20" is read unconverted as northing 10 and easting 20, so X =
            ' 20 and Y = 10.
            unEdImportLandXML.LoadLandXmlFile(WriteFile("plain.xml", "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2"">",
                                                        "<CgPoints><CgPoint>10 20</CgPoint></CgPoints>", "</LandXML>"))
            ' Each file's point table is named after that file.
            Dim feet As unEdPoint = objTables("feet_CgPoints").Features(0).GraphicObject.Vertex(0)
            Dim plain As unEdPoint = objTables("plain_CgPoints").Features(0).GraphicObject.Vertex(0)
            Assert.Equal({12000.0, 1200.0, 20.0, 10.0}, {Math.Round(feet.X, 6), Math.Round(feet.Y, 6), plain.X, plain.Y})
        End Sub

        ''' <summary> An empty Profile and a tab between a point's values cost the group none of its alignments. </summary>
        <Fact>
        Public Sub LandXml_Alignments_WithAnEmptyProfile_KeepTheirHorizontalLine()
            ' A1's End holds a tab between its two values, and A1 has an empty Profile. A2 follows
            ' with a plain line.
            unEdImportLandXML.LoadLandXmlFile(WriteFile("road.xml", "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2"">", "<Alignments>",
                                                        "<Alignment name=""A1""><CoordGeom><Line><Start>0 0</Start><End>0" & vbTab & "100</End></Line></CoordGeom><Profile name=""P""/></Alignment>",
                                                        "<Alignment name=""A2""><CoordGeom><Line><Start>0 0</Start><End>50 0</End></Line></CoordGeom></Alignment>",
                                                        "</Alignments>", "</LandXML>"))
            Dim alignments As clsFeatureTable = TableEndingWith("_Alignments")
            ' Both alignments come in, in file order, with their names in the Alignment_name
            ' column.
            Assert.Equal({"A1", "A2"}, alignments.Features.Select(Function(f) f.DataRow("Alignment_name").ToString))
            ' End "0<tab>100" is northing 0 and easting 100, so the line's second vertex has X =
            ' 100.
            Assert.Equal(100.0, alignments.Features(0).GraphicObject.Vertex(1).X)
        End Sub

        ''' <summary> A link without a material number gets none; the links after it still come in. </summary>
        <Fact>
        Public Sub Mouse_LinkWithoutMaterialNo_KeepsTheLinksAfterIt()
            ' L1's MaterialNo is empty after its last comma. L2 follows with MaterialNo 5.
            unEdImportMOUSE.OpenUNDFile(WriteFile("blank.und", "[MOUSE_NODES]", "   NODEHeader = 'NodeID', 'TypeNo', 'X', 'Y', 'InvertLevel', 'GroundLevel', 'Diameter'",
                                                  "   NODE = 'N1', 1, 100, 200, 250.5, 253, 1.0", "   NODE = 'N2', 1, 150, 200, 249, 252, 1.0", "EndSect",
                                                  "[MOUSE_LINKS]", "   LINKHeader = 'LinkID', 'FromNode', 'ToNode', 'TypeNo', 'Diameter', 'MaterialNo'",
                                                  "   LINK = 'L1', 'N1', 'N2', 1, 0.4, ", "   LINK = 'L2', 'N2', 'N1', 1, 0.3, 5", "EndSect"))
            Assert.Equal({"L1", "L2"}, Ids("k_usek"))
            ' MaterialNo 5 is expected as "ocel".
            Assert.Equal("ocel", objTables("k_usek").Feature("L2").DataRow("c_material"))
        End Sub

        ''' <summary> A one-letter material takes that letter as its code; the materials after it still come in. </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXml_OneLetterMaterial_KeepsTheMaterialsAfterIt()
            ' A material named by the single letter Q, followed by Quartzite.
            unEdImportMikeUrbanSimpleXML.OpenMikeUrbanSimpleXMLFile(WriteFile("materials.xml", "<MU><Group Name=""ms_Material""><Rows>",
                                                                              "<R MUID=""Q"" EQRough=""0.002"" Manning=""0.012""/>", "<R MUID=""Quartzite"" EQRough=""0.003"" Manning=""0.015""/>", "</Rows></Group></MU>"))
            ' Finds the one material row whose nazev equals the name. Equals is called on the
            ' name, so rows with a null nazev are skipped.
            Dim material As Func(Of String, DataRow) = Function(name) objTables("c_material").DataTable.Rows.Cast(Of DataRow).Single(Function(r) name.Equals(r("nazev")))
            ' The one-letter name is taken whole as its znacka.
            Assert.Equal("Q", material("Q")("znacka"))
            Assert.Equal(0.015, CDbl(material("Quartzite")("n")))
        End Sub

        ''' <summary> A cross-section whose ID holds a quote is stored once, and a pipe of that section takes its size. </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXml_CrossSectionIdWithAQuote_IsStoredOnce()
            ' Builds one point of cross section O'Neil as an (HX, WZ) row.
            Dim point As Func(Of Double, Double, String) = Function(hx, wz) String.Format("<R CrsID=""O'Neil"" HX=""{0}"" WZ=""{1}""/>", hx, wz)
            ' Four points from (0,0) to (0.8,1.2) make a 0.8 by 1.2 box. The link L1 uses that
            ' section by its ID.
            unEdImportMikeUrbanSimpleXML.OpenMikeUrbanSimpleXMLFile(WriteFile("crs.xml", "<MU>", "<Group Name=""ms_CRS""><Rows><R MUID=""O'Neil"" TypeNo=""3""/></Rows></Group>",
                                                                              "<Group Name=""ms_CRSD""><Rows>", point(0, 0), point(0.8, 0), point(0.8, 1.2), point(0, 1.2), "</Rows></Group>",
                                                                              "<Group Name=""msm_Link""><Rows>",
                                                                              String.Format("<R MUID=""L1"" TypeNo=""2"" CrsID=""O'Neil"" SHAPE=""{0}""/>", Convert.ToBase64String(Blob({2, 2}, 100, 200, 150, 200))),
                                                                              "</Rows></Group>", "</MU>"))
            ' The catalogue holds exactly one row named O'Neil, even though the name holds an
            ' apostrophe.
            Assert.Equal(1, objTables("c_profil_nazev").DataTable.Rows.Cast(Of DataRow).Count(Function(r) "O'Neil".Equals(r("nazev"))))
            ' L1 takes the section's width of 0.8 and height of 1.2.
            Assert.Equal({0.8, 1.2}, {CDbl(objTables("k_usek").Feature("L1").DataRow("sirka")), CDbl(objTables("k_usek").Feature("L1").DataRow("vyska"))})
        End Sub

        ''' <summary> The optional columns of the MIKE URBAN structure file reach weirs and orifices each from its own table's list. </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXml_OptionalAttributes_GoToTheirOwnTable()
            ' The MIKE URBAN structure file lives under the user's Personal folder. The test
            ' writes one there that lists gate_no for k_otvor and crest_no for k_preliv.
            Dim structure_file As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), unEdImportMain.unEdService.GetApplicationName(), "UpdateStructure", "update_brararex.kanal_structure_for_mikeurban.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(structure_file))
            ' Keeps any file already in place so that Finally can put it back.
            Dim kept As String = If(File.Exists(structure_file), File.ReadAllText(structure_file), Nothing)
            File.WriteAllText(structure_file, "<unEdFeatureStructure><tables><k_otvor><columns><item name=""gate_no"" data_type=""System.String""/></columns></k_otvor>" &
                                              "<k_preliv><columns><item name=""crest_no"" data_type=""System.String""/></columns></k_preliv></tables></unEdFeatureStructure>")
            Try
                ' The same columns are added to the project tables so the imported values have a
                ' place to go.
                objTables("k_otvor").ColumnAdd(New DataColumn("gate_no", GetType(String)))
                objTables("k_preliv").ColumnAdd(New DataColumn("crest_no", GetType(String)))
                Dim line As String = Convert.ToBase64String(Blob({2, 2}, 100, 200, 150, 200))
                ' The orifice row carries gate_no and the weir row crest_no, both with the same
                ' two-point line.
                unEdImportMikeUrbanSimpleXML.OpenMikeUrbanSimpleXMLFile(WriteFile("mu.xml", "<MU>", String.Format("<Group Name=""msm_Orifice""><Rows><R MUID=""OR1"" gate_no=""G7"" SHAPE=""{0}""/></Rows></Group>", line),
                                                                                  String.Format("<Group Name=""msm_Weir""><Rows><R MUID=""W1"" crest_no=""C3"" SHAPE=""{0}""/></Rows></Group>", line), "</MU>"))
                Assert.Equal({"G7", "C3"}, {objTables("k_otvor").Feature("OR1").DataRow("gate_no"), objTables("k_preliv").Feature("W1").DataRow("crest_no")})
            Finally
                ' Restores the earlier file, or deletes the test's own when there was none, even
                ' after a failed assertion.
                If kept Is Nothing Then File.Delete(structure_file) Else File.WriteAllText(structure_file, kept)
            End Try
        End Sub

        ''' <summary> A metric file after a US one, OPTIONS with both start dates, a description line before each SHAPE curve. </summary>
        <Fact>
        Public Sub Swmm_Inp_AfterAUsFile_ReadsMetresTheStartDateAndEachCurvesDescription()
            ' A US file in CFS with elevation offsets comes first, then a new project.
            unEdImportSWMM.OpenINPFile(WriteFile("us.inp", "[OPTIONS]", "FLOW_UNITS CFS", "LINK_OFFSETS ELEVATION", "[JUNCTIONS]", "U1 100 3", "[END]"))
            MainWindow.Form().LoadNewEmptyProject()
            ' A metric file with offsets. START_DATE and REPORT_START_DATE both appear, each SHAPE
            ' curve has a comment line before it, and T1 has a time with no date.
            unEdImportSWMM.OpenINPFile(WriteFile("si.inp", "[OPTIONS]", "FLOW_UNITS LPS", "START_DATE 03/01/2020", "REPORT_START_DATE 03/05/2020",
                                                 "[JUNCTIONS]", "J1 100 3", "J2 99.5", "J3 99", "[CONDUITS]", "E1 J1 J2 50 0.013 0.5 0", "E2 J2 J3 40 0.013 0 0",
                                                 "[XSECTIONS]", "E1 CUSTOM 1 EGG1 0 0 1", "E2 CUSTOM 1 EGG2 0 0 1",
                                                 "[CURVES]", ";first egg", "EGG1 SHAPE 0.0 0.0 0.5 0.8 1.0 0.0", ";second egg", "EGG2 SHAPE 0.0 0.0 0.5 0.6 1.0 0.0",
                                                 "[TIMESERIES]", "T1 6 2", "[COORDINATES]", "J1 10 20", "J2 50 20", "J3 90 20", "[END]"))
            ' J1's coordinates are not converted as feet.
            Assert.Equal({10.0, 20.0}, {objTables("k_uzel").Feature("J1").GraphicObject.Vertex(0).X, objTables("k_uzel").Feature("J1").GraphicObject.Vertex(0).Y})
            ' E1's inlet offset of 0.5 is a depth above J1's invert of 100, giving 100.5.
            Assert.Equal(100.5, CDbl(objTables("k_usek").Feature("E1").DataRow("vtok")), 6)
            ' T1's time of 6 hours with no date is placed on START_DATE's day plus 0.25, which is
            ' 6 of 24 hours, not on the report start. It is stored as a one-point line (date
            ' value, 2).
            Assert.Equal(Blob({2, 1}, New Date(2020, 3, 1).ToOADate + 0.25, 2), objTables("c_data").DataTable.Select("nazev='T1'").Single()("h1"))
            ' The comment line before each curve becomes that profile's popis.
            Assert.Equal({"first egg", "second egg"}, {"EGG1", "EGG2"}.Select(Function(id) objTables("c_profil_nazev").DataTable.Select("nazev='" & id & "'").Single()("popis")))
        End Sub

        <Fact>
        Public Sub DxfFile_ClockwiseBulge_BendsTheSegmentOneHalfTurnToItsRight()
            ' A two-vertex LWPOLYLINE from (10,0) to (0,0). The bulge −1 sits on the first vertex:
            ' a half circle, clockwise, about (5,0).
            unEdImportDXF.OpenDXFFile(WriteFile("arc.dxf", "0", "SECTION", "2", "ENTITIES",
                                                "0", "LWPOLYLINE", "8", "kerb", "90", "2", "70", "0", "10", "10", "20", "0", "42", "-1", "10", "0", "20", "0",
                                                "0", "ENDSEC", "0", "EOF"), enumDataSourceType.FILE, True)
            Dim arc As List(Of unEdPoint) = TableEndingWith("_POLYLINE").Features.Single.GraphicObject.Vertexes
            ' The arc still ends on the second vertex, (0,0).
            Assert.Equal({0.0, 0.0}, {arc.Last.X, arc.Last.Y})
            ' Going clockwise from (10,0) to (0,0) about (5,0), the arc passes through (5,−5).
            ' Every point has Y between −5 and 0.
            Assert.All(arc, Sub(p) Assert.InRange(p.Y, -5.01, 0.01))
            ' Every vertex lies within 0.01 of radius 5 about (5,0).
            Assert.All(arc, Sub(p) Assert.InRange(Math.Sqrt((p.X - 5) ^ 2 + p.Y ^ 2), 4.99, 5.01))
            ' closed, the bulge on its last vertex: the closing segment back to the first is the same half circle
            MainWindow.Form().LoadNewEmptyProject()
            ' Closed by code 70 = 1, with (0,0) then (10,0). The bulge on (10,0) bends the closing
            ' segment back to (0,0).
            unEdImportDXF.OpenDXFFile(WriteFile("ring.dxf", "0", "SECTION", "2", "ENTITIES",
                                                "0", "LWPOLYLINE", "8", "kerb", "90", "2", "70", "1", "10", "0", "20", "0", "10", "10", "20", "0", "42", "-1",
                                                "0", "ENDSEC", "0", "EOF"), enumDataSourceType.FILE, True)
            Dim ring As List(Of unEdPoint) = TableEndingWith("_POLYGON").Features.Single.GraphicObject.Vertexes
            ' The closing half circle reaches its lowest point, Y = −5.
            Assert.InRange(ring.Min(Function(p) p.Y), -5.01, -4.99)
            Assert.All(ring, Sub(p) Assert.InRange(Math.Sqrt((p.X - 5) ^ 2 + p.Y ^ 2), 4.99, 5.01))
        End Sub

        <Fact>
        Public Sub Mike11_Simulation_WithACrossSectionFileNotNamedXns11_StillCreatesTheNetwork()
            ' Only the network file is written. The .xns cross-section file named in the
            ' simulation does not exist.
            WriteFile("river.nwk11", "[POINTS]", "   point = 1, 100.5, 200, 1, 0", "EndSect")
            ' The simulation names a cross-section file ending in .xns rather than .xns11.
            unEdImportMIKE11.OpenSIM11File(WriteFile("river.sim11", "[Input]", "   nwk = |.\river.nwk11|".Replace("|", "'"), "   xs = |.\river.xns|".Replace("|", "'"), "EndSect"))
            Assert.Equal(1, objTables("m11_points").Features.Count)
        End Sub

        ''' <summary> A topology file: two nodes with one ID holding an apostrophe, and a reach with an open cross section. </summary>
        <Fact>
        Public Sub Mike1D_Topology_RenamesATakenIdAndKeepsAnOpenSectionOpen()
            ' The topology file is written field by field with BinaryWriter: Int32s, doubles,
            ' singles, bytes and strings with a length prefix. Both nodes carry the ID N'1, at X 0
            ' and X 20.
            Dim topo As String = Path.Combine(folder, "net.M1Dtopo")
            Using w As New BinaryWriter(File.Create(topo))
                w.Write(0) : w.Write(2) : w.Write(1) : w.Write(0)
                For Each x As Double In {0.0, 20}
                    w.Write("N'1") : w.Write(x) : w.Write(0.0) : w.Write(98.0F) : w.Write(100.0F) : w.Write(1.0F) : w.Write(CByte(2))
                Next
                ' Reach R1 runs from (0,0) to (20,0) between the two N'1 nodes.
                w.Write("R1") : w.Write(2) : w.Write(0.0) : w.Write(0.0) : w.Write(0.0F) : w.Write(20.0) : w.Write(0.0) : w.Write(0.0F)
                w.Write("N'1") : w.Write("N'1") : w.Write(CByte(1)) : w.Write(20.0F) : w.Write(98.0F) : w.Write(97.0F)
                w.Write(CByte(5)) : w.Write(2.0F) : w.Write(1.0F) : w.Write("X1") : w.Write(3)
                ' Three section points, (0,1), (1,0) and (2,1), each written as X, Y and a zero
                ' byte.
                Dim xy() As Single = {0, 1, 1, 0, 2, 1}
                For i As Integer = 0 To 4 Step 2
                    w.Write(xy(i)) : w.Write(xy(i + 1)) : w.Write(CByte(0))
                Next
            End Using
            unEdImportMike1D.OpenMike1DResultFile(topo)
            ' The second node's taken ID is kept with a suffix, "N'1_", and not merged with the
            ' first.
            Assert.StartsWith("N'1_", Ids("k_uzel")(1))
            ' The open section is stored as a three-point line, without a point closing it back to
            ' (0,1).
            Assert.Equal(Blob({2, 3}, 0, 1, 1, 0, 2, 1), objTables("c_profil_nazev").DataTable.Select("nazev='X1'").Single()("SHAPE"))
        End Sub

        ''' <summary> A metric project after an English-units one: a levee on the second side of a bent cut line, at its own height, its address its share of the whole section's length. </summary>
        <Fact>
        Public Sub HecRas_CrossSection_PlacesALeveeOnTheSecondSideOfItsCutLine()
            NewTable("usek_toku", enumFeatureType.Edge, "c_tok$")
            NewTable("segment_toku", enumFeatureType.Edge, "usek_toku_id$")
            NewTable("profil", enumFeatureType.Edge, "usek_toku_id$", "staniceni")
            NewTable("stycnik", enumFeatureType.Point, "usek_toku_id$", "staniceni")
            ' The bridge table also holds a description and a width.
            NewTable("most", enumFeatureType.Point, "usek_toku_id$", "staniceni", "popis$", "sirka")
            ' Pads each value to 16 characters, the column width of HEC-RAS coordinate lines.
            Dim f16 As Func(Of Double(), String) = Function(v) String.Concat(v.Select(Function(x) x.ToString.PadLeft(16)))
            Dim prj As String = WriteFile("brook.prj", "Proj Title=brook", "Current Plan=p01", "SI Units")
            WriteFile("brook.p01", "Plan Title=plan", "Geom File=g01", "Flow File=f01")
            ' Cross section 100's cut line runs (0,−20), (0,0), (20,0), which is 40 long. Its
            ' stations run from 0 to 40. "Levee=-1,30,106" puts the second-side levee at station
            ' 30, with height 106. A bridge at 95 lies between sections 100 and 90.
            WriteFile("brook.g01", "Geom Title=geometry", "River Reach=Brook           ,Upper reach     ", "Reach XY= 2 ", f16({-10, -10, 10, 10}), "", "Rch Text X Y=0,0", "",
                      "Type RM Length L Ch R = 1 ,100 ,10,10,10", "XS GIS Cut Line=3", f16({0, -20, 0, 0}), f16({20, 0}),
                      "#Sta/Elev= 3 ", String.Concat({0, 105, 20, 100, 40, 105}.Select(Function(v) v.ToString.PadLeft(8))), "Levee=-1,30,106,0,,", "",
                      "Type RM Length L Ch R = 3 ,95 ,,,", "Deck Dist Width WeirC Skew NumUp NumDn MinLoCord MaxHiCord MaxSubmerge Is_Ogee", "2,4,1.4,0,2,2,,,,0",
                      "       0      10", "     106     106", "     104     104", "       0      10", "     106     106", "     104     104", "",
                      "Type RM Length L Ch R = 1 ,90 ,0,0,0", "XS GIS Cut Line=2", f16({0, 20, 20, 0}), "#Sta/Elev= 3 ", String.Concat({0, 105, 14, 100, 28, 105}.Select(Function(v) v.ToString.PadLeft(8))), "", "")
            ' A project in English units is read first. The metric project after it must not be
            ' read in feet.
            unEdImportHecRas.OpenHecRasPrjFile(WriteFile("old.prj", "Proj Title=old", "English Units"), folder, "old")
            unEdImportHecRas.OpenHecRasPrjFile(prj, folder, "brook")
            Dim levee As IFeature = objTables("stycnik").Features.Single(Function(f) f.SubType = 5)
            ' Station 30 of a 40-long section: 30 / 40 = 0.75, stored as 75.
            Assert.Equal(75.0, levee.ToConnection.FeatureAddress, 3)
            ' The levee point takes the levee's own height, 106.
            Assert.Equal(106.0, levee.GraphicObject.Vertex(0).Z, 3)
            ' the reach name holds a space: the section is still keyed to the reach, and the levee to the section
            Dim reach As String = objTables("usek_toku").Features.Single.sellaTiaID
            ' The section's ID ends in its river station, ".100".
            Dim section As IFeature = objTables("profil").Features.Single(Function(f) f.sellaTiaID.EndsWith(".100"))
            Assert.Equal({reach, section.sellaTiaID}, {section.DataRow("usek_toku_id").ToString, levee.ToConnection.FeatureID})
            Assert.All(objTables("segment_toku").Features, Sub(f) Assert.Equal(reach, f.DataRow("usek_toku_id").ToString))
            Assert.NotEmpty(objTables("segment_toku").Features)
            ' the bridge between the two sections is placed on their segment
            Assert.Equal("segment_toku", objTables("most").Features.Single.ToConnection.FeatureTable)
        End Sub

        ''' <summary>
        ''' A second survey folder goes to a sewer line of its own name. Its bell pipe keeps width and height, and the
        ''' pipe whose start manhole has no depth still gets its length.
        ''' </summary>
        <Fact>
        Public Sub ZalbetorSurvey_SecondFolder_TakesItsOwnLineAndBellSizes()
            ' Two survey folders, 12 and 13. Each start manhole has no depth, and each pipe is a
            ' bell section with no start depth.
            For Each line As String In {"12", "13"}
                Directory.CreateDirectory(Path.Combine(folder, line))
                File.WriteAllLines(Path.Combine(folder, line, "manholes.csv"), {"ID;X;Y;TERRAIN;DEPTH;SHAPE;WIDTH;LENGTH;NOTE", line & "001A;0;0;250;;circle;1;1;", line & "001B;30;40;249;2;circle;1;1;"})
                File.WriteAllLines(Path.Combine(folder, line, "pipes.csv"), {"ID;FROM;TO;DEPTH_FROM;DEPTH_TO;SHAPE;WIDTH;HEIGHT;MATERIAL", line & "001P;" & line & "001A;" & line & "001B;;2;bell;1.2;0.9;"})
                ' Each folder is imported in turn into the same project.
                Assert.True(unEdImportStructZALBETOR.OpenZALBETORSewerSurveyTextFiles(Path.Combine(folder, line)))
            Next
            Dim pipe As IFeature = objTables("k_usek").Feature("13001P")
            ' The second folder's pipe goes to the line named after its own folder, "13".
            Assert.Equal("13", pipe.DataRow("c_stoka"))
            ' The bell keeps 1.2 wide by 0.9 high. Its length is that of (0,0) to (30,40): √(30² +
            ' 40²) = 50.
            Assert.Equal({1.2, 0.9, 50.0}, {CDbl(pipe.DataRow("sirka")), CDbl(pipe.DataRow("vyska")), CDbl(pipe.DataRow("delka"))})
        End Sub

        ''' <summary>
        ''' A file imported twice: a manhole label with an apostrophe, a tap on the pipe, a cross section, and extension
        ''' tables with no row for the manhole or the pipe. The second import adds every element again under label_ID.
        ''' </summary>
        <Fact>
        Public Sub SewerGems_SQLite_TwiceWithTapCrossSectionAndApostrophe()
            ' Elements 1 and 2 are gravity nodes O'Hara and MH2, and 3 is conduit P1. Element 5
            ' (X1) is a node with no gravity row. Element 6 is tap T1 on link 3. The extension
            ' tables have no rows.
            Dim db As String = WriteSQLite("twice.sqlite",
                "create table HMIDomainDataSet(DomainDataSetID, ActiveScenarioID); insert into HMIDomainDataSet values(1, 1)",
                "create table HMIScenarioAlternative(ScenarioID, AlternativeTypeID, AlternativeID); insert into HMIScenarioAlternative values(1,1,1),(1,2,1),(1,3,1),(1,4,1),(1,7,1),(1,21,1),(1,22,1),(1,100,1)",
                "create table HMIAlternative(AlternativeID, ParentID); insert into HMIAlternative values(1, null)",
                "create table HMIDomainElement(DomainElementID, DomainElementTypeID, IsDeleted, IsPrototype, DomainDataSetID); insert into HMIDomainElement values(1,1,0,0,1),(2,1,0,0,1),(3,3,0,0,1),(5,9,0,0,1),(6,26,0,0,1)",
                "create table HMIModelingElement(ElementID, Label, Notes, IsDeleted, DomainDataSetID); insert into HMIModelingElement values(1,'O''Hara',null,0,1),(2,'MH2',null,0,1),(3,'P1',null,0,1),(5,'X1',null,0,1),(6,'T1',null,0,1)",
                "create table HMISelectionSet(SelectionSetID, SelectionSetElementIDs, SelectionSetCount, SelectionSetType, IsDeleted, DomainDataSetID)",
                "create table BaseNode(DomainElementID); insert into BaseNode values(1),(2),(5)",
                "create table BaseNode_HMIActiveTopology_Data(DomainElementID, AlternativeID, HMIActiveTopologyIsActive); insert into BaseNode_HMIActiveTopology_Data values(1,1,1),(2,1,1),(5,1,1)",
                "create table BaseNode_HmiDataSetGeometry_Data(DomainElementID, AlternativeID, HMIGeometry); insert into BaseNode_HmiDataSetGeometry_Data values(1,1,@n1),(2,1,@n2),(5,1,@n2)",
                "create table BaseNode_Physical_Data(DomainElementID, AlternativeID, Physical_GroundElevation); insert into BaseNode_Physical_Data values(1,1,330),(2,1,329),(5,1,329)",
                "create table GravityNode(DomainElementID); insert into GravityNode values(1),(2)",
                "create table GravityNode_Physical_Data(DomainElementID, AlternativeID, Physical_InvertElevation); insert into GravityNode_Physical_Data values(1,1,320),(2,1,319)",
                "create table GravitySurfaceStructure(DomainElementID)",
                "create table Manhole_HMIUserDefinedExtensions_Data(DomainElementID, AlternativeID, MH_Data_Source)",
                "create table Conduit_HMIUserDefinedExtensions_Data(DomainElementID, AlternativeID, CO_Data_Source)",
                "create table CrossSectionNode(DomainElementID)",
                "create table TapNode(DomainElementID); insert into TapNode values(6)",
                "create table TapNode_HMIActiveTopology_Data(DomainElementID, AlternativeID, HMIActiveTopologyIsActive); insert into TapNode_HMIActiveTopology_Data values(6,1,1)",
                "create table TapNode_HmiDataSetGeometry_Data(DomainElementID, AlternativeID, HMIGeometry); insert into TapNode_HmiDataSetGeometry_Data values(6,1,@n1)",
                "create table TapNode_HMIDataSetTopology_Data(DomainElementID, AlternativeID, HMITopologyReferenceNodeLinkID); insert into TapNode_HMIDataSetTopology_Data values(6,1,3)",
                "create table TapNode_Physical_Data(DomainElementID, AlternativeID, TapConnectsAt, TapElevationOffset); insert into TapNode_Physical_Data values(6,1,0,1)",
                "create table BaseLink(DomainElementID); insert into BaseLink values(3)",
                "create table BaseLink_HMIActiveTopology_Data(DomainElementID, AlternativeID, HMIActiveTopologyIsActive); insert into BaseLink_HMIActiveTopology_Data values(3,1,1)",
                "create table BaseLink_HmiDataSetGeometry_Data(DomainElementID, AlternativeID, HMIGeometry); insert into BaseLink_HmiDataSetGeometry_Data values(3,1,@l3)",
                "create table BaseLink_HMIDataSetTopology_Data(DomainElementID, AlternativeID, HMITopologyStartNodeID, HMITopologyStopNodeID); insert into BaseLink_HMIDataSetTopology_Data values(3,1,1,2)",
                "create table BaseLink_Physical_Data(DomainElementID, AlternativeID, Physical_IsUserDefinedLength, Physical_UserDefinedLength); insert into BaseLink_Physical_Data values(3,1,0,null)",
                "create table GravityLinkBase(DomainElementID)",
                "create table PhysicalLink(DomainElementID); insert into PhysicalLink values(3)",
                "create table PhysicalLink_Physical_Data(DomainElementID, AlternativeID, Physical_SetInvertToUpstream, Physical_UpstreamInvert, Physical_SetInvertToDownstream, Physical_DownstreamInvert); insert into PhysicalLink_Physical_Data values(3,1,0,320,0,319)",
                "create table Conduit(DomainElementID); insert into Conduit values(3)",
                "create table Conduit_Physical_Data(DomainElementID, AlternativeID, Physical_IsDivertedLink, DiversionType, ConduitType, ConduitShape, ConduitSpan, ConduitRise, Physical_NumberOfBarrels, Physical_ConduitShapeLabel, ConduitDiameter); " &
                "insert into Conduit_Physical_Data values(3,1,0,0,0,2,null,null,1,null,1)")
            ' First import into the empty project.
            unEdImportSewerGEMS.OpenSewerGemsSQLiteDatabase(db)
            ' No extension rows exist, so data_source stays null for the manhole and the pipe.
            Assert.Equal({DBNull.Value, DBNull.Value}, {objTables("k_uzel").Feature("O'Hara").DataRow("data_source"), objTables("k_usek").Feature("P1").DataRow("data_source")})
            ' The tap is connected to the pipe it references, link 3, which is P1.
            Assert.Equal("P1", objTables("k_uzel").Feature("T1").ToConnection.FeatureID)
            ' The same database again, into the same project.
            unEdImportSewerGEMS.OpenSewerGemsSQLiteDatabase(db)
            ' The second copies keep their labels with "_" and their element ID: O'Hara_1, MH2_2
            ' and T1_6. X1 is expected in neither import.
            Assert.Equal({"O'Hara", "MH2", "T1", "O'Hara_1", "MH2_2", "T1_6"}, Ids("k_uzel"))
            ' The pipe likewise comes in a second time as P1_3.
            Assert.Equal({"P1", "P1_3"}, Ids("k_usek"))
        End Sub

    End Class

End Namespace
